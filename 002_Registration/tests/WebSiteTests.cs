using System.IO;
using System.Net;
using System.Net.Sockets;
using Registration;
using Xunit;

// The maker's site is the stand-in in stubs/WebSite, on a free port of 127.0.0.1.
public class WebSiteTests
{
    private static string StartSite(string folder)
    {
        // Listening on port 0 makes the system choose a free port, which is read and then released
        // for the site to bind.
        var probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        int port = ((IPEndPoint)probe.LocalEndpoint).Port;
        probe.Stop();
        new WebSite.WebSite(port, folder).Start();
        return "http://127.0.0.1:" + port + "/";
    }

    [Fact]
    public void ActivationRequestsReachTheResponderAndAreRefused()
    {
        string site = StartSite(Path.GetTempPath()) + "Registration/phpseclib/responder.php";
        string reply = "";
        // The site echoes the posted body, so the reply shows the field names that were sent.
        Activation.SubmitActivationRequest("SERIAL-1", "IPA Typing Assistant", "CODE42", site, "False", ref reply);
        Assert.Contains("SerialKey=SERIAL-1", reply);
        Assert.Contains("Program=IPA Typing Assistant", reply);
        Assert.Contains("InstallationCode=CODE42", reply);
        // Set true first, so the assert shows that CheckHeader clears it on this reply.
        bool success = true;
        Activation.CheckHeader(ref reply, ref success);
        Assert.False(success);

        string manualReply = "";
        new Activation().ManualActivation("SERIAL-2", "IPA Typing Assistant", "CODE42", site, true, ref manualReply);
        Assert.Contains("SerialKey=SERIAL-2", manualReply);
        Assert.Contains("SendEmail=True", manualReply);
    }

    [Fact]
    public void ErrorReportArrivesAtTheReceiver()
    {
        // A new random folder, so the reports file holds only this test's report.
        string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
        ErrorReport.GenerateReport("Line Number: 3 _ Error: boom", "boom", StartSite(folder) + "reporting/errorreport.php");
        string reports = File.ReadAllText(Path.Combine(folder, WebSite.WebSite.ReportsFile));
        Assert.Contains("Details=Line Number: 3 _ Error: boom", reports);
        Assert.Contains("Message=boom", reports);
    }
}
