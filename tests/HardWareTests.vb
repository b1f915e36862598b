Imports System.IO
Imports LanriZo.BrivoRa

Public Class HardWareTests
    <Fact>
    Public Sub GivesTheMacAddressOfTheFirstAdapterWithAnIPAddress()
        ' The expected MAC is found the way the stub lists adapters: the non-loopback adapter with
        ' the lowest ifindex among those holding an IP address, in upper case.
        Dim ipNets = Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces.
            Where(Function(n) n.GetIPProperties.UnicastAddresses.Count > 0).Select(Function(n) n.Name)
        Dim sFirst As String = Directory.GetDirectories("/sys/class/net").
            Where(Function(s) Path.GetFileName(s) <> "lo" AndAlso ipNets.Contains(Path.GetFileName(s))).
            OrderBy(Function(s) CInt(File.ReadAllText(s & "/ifindex"))).First
        Assert.Equal(File.ReadAllText(sFirst & "/address").Trim.ToUpperInvariant, HardWare.GetMacID())
        Assert.Matches("^([0-9A-F]{2}:){5}[0-9A-F]{2}$", HardWare.GetMacID())
    End Sub

    <Fact>
    Public Sub GivesTheProcessorId()
        ' Sixteen hex digits: the feature word, then the signature, eight each.
        Assert.Matches("^[0-9A-F]{16}$", HardWare.GetCpuId())
    End Sub
End Class
