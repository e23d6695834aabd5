/*
 * Tests Activation's licence checks with a new RSA key pair from Keypair in each test: a licence
 * is signed here with the private key and checked with the public key and a hardware ID. The cases
 * are the matching machine, another machine, a genuine signature over a changed message, a missing
 * file, a first activation that saves the licence file, and how CheckHeader reads a server reply.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using Registration;
using Xunit;

public class LicenceTests
{
    // A licence as the maker makes one: the Base64 signature, then the Base64 of "trial&hardwareID".
    private static string MakeLicence(string privateKey, string message)
    {
        byte[] bytes = Encoding.UTF8.GetBytes(message);
        using (var rsa = new RSACryptoServiceProvider())
        {
            rsa.FromXmlString(privateKey);
            // The SHA-1 signature and the message are Base64-encoded separately and joined with no
            // separator, so FindCodes has to split them apart again.
            return Convert.ToBase64String(rsa.SignData(bytes, new SHA1CryptoServiceProvider())) + Convert.ToBase64String(bytes);
        }
    }

    /// <summary>
    /// This machine's processor ID followed by its board ID, the hardware ID that each licence
    /// below is signed for.
    /// </summary>
    private static readonly string HardwareID = GetSysInfo.GetProcessorId() + GetSysInfo.GetMotherBoardID();

    [Fact]
    public void LicenceFileMatchesOnlyItsHardwareAndSignedMessage()
    {
        Keypair keys = Keypair.CreateNewKeys();
        string licence = MakeLicence(keys.Privatekey, "trial&" + HardwareID);
        string file = Path.GetTempFileName();
        File.WriteAllText(file, licence);

        Assert.Equal(true, Activation.CheckActivation("LicenceTest", file, HardwareID, false, keys.Publickey));
        Assert.Equal(false, Activation.CheckActivation("LicenceTest", file, "another machine", false, keys.Publickey));

        string signature = null, message = null;
        Activation.FindCodes(licence, ref signature, ref message);
        // The genuine signature now sits over a message naming another machine, so the hardware ID
        // matches and only the signature check can refuse it.
        string changed = signature + Convert.ToBase64String(Encoding.UTF8.GetBytes("trial&another machine"));
        Assert.NotEqual(true, Activation.DecryptMessage(changed, "LicenceTest", false, "another machine", keys.Publickey));
        Assert.Equal(false, Activation.CheckActivation("LicenceTest", Path.Combine(Path.GetTempPath(), "no such licence"), HardwareID, false, keys.Publickey));
    }

    [Fact]
    public void FirstActivationWritesTheLicenceFile()
    {
        Keypair keys = Keypair.CreateNewKeys();
        string licence = MakeLicence(keys.Privatekey, "trial&" + HardwareID);
        // DecryptMessage with true as its third argument is expected to write the licence into
        // this folder under the user's application data, under the name LicenseFileName.
        string folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Calsavex", "FirstActivationTest");
        Directory.CreateDirectory(folder);
        string file = Path.Combine(folder, Activation.LicenseFileName);
        File.Delete(file);

        Assert.Equal(true, Activation.DecryptMessage(licence, "FirstActivationTest", true, HardwareID, keys.Publickey));
        Assert.True(Activation.AppActivated);
        Assert.Equal(licence, File.ReadAllText(file));
        Assert.Equal(true, Activation.CheckActivation("FirstActivationTest", file, HardwareID, false, keys.Publickey));
    }

    [Fact]
    public void CheckHeaderAcceptsOnlyASuccessReply()
    {
        string reply = "Success:LICENCE";
        bool success = false;
        Activation.CheckHeader(ref reply, ref success);
        Assert.True(success);
        Assert.Equal("LICENCE", reply);

        reply = "<html>Invalid serial key</html>";
        // success is still true from the first reply, so this shows that CheckHeader clears it and
        // leaves a refused reply unchanged.
        Activation.CheckHeader(ref reply, ref success);
        Assert.False(success);
        Assert.Equal("<html>Invalid serial key</html>", reply);
    }
}
