/*
 * Checks that GetSysInfo's IDs for this machine are well formed and the same between calls, and
 * that its MAC address belongs to one of the kernel's network adapters.
 */
using System.IO;
using System.Linq;
using Registration;
using Xunit;

public class GetSysInfoTests
{
    [Fact]
    public void HardwareIDsComeFromThisMachine()
    {
        string processor = GetSysInfo.GetProcessorId(), board = GetSysInfo.GetMotherBoardID();
        Assert.Matches("^[0-9A-F]{16}$", processor);
        Assert.NotEmpty(board);
        Assert.Equal(processor + board, GetSysInfo.GetProcessorId() + GetSysInfo.GetMotherBoardID());

        string mac = GetSysInfo.GetMACAddress();
        Assert.DoesNotContain(":", mac);
        // Adapter addresses with their colons removed and upper-cased, which is the form
        // GetMACAddress must return.
        var adapters = Directory.GetDirectories("/sys/class/net").Select(d => File.ReadAllText(Path.Combine(d, "address")).Trim().Replace(":", "").ToUpperInvariant());
        Assert.Contains(mac, adapters);

        Assert.Matches("^[0-9A-F]{8}$", GetSysInfo.GetVolumeSerial());
    }
}
