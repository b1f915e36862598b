Imports System.IO
Imports LanriZo.BrivoRa

Public Class HardWareTests
    <Fact>
    Public Sub GivesTheFirstAdaptersMacAddress()
        Dim sFirst As String = Directory.GetDirectories("/sys/class/net").
            Where(Function(s) Path.GetFileName(s) <> "lo").
            OrderBy(Function(s) CInt(File.ReadAllText(s & "/ifindex"))).First
        Assert.Equal(File.ReadAllText(sFirst & "/address").Trim.ToUpperInvariant, HardWare.GetMacID())
        Assert.Matches("^([0-9A-F]{2}:){5}[0-9A-F]{2}$", HardWare.GetMacID())
    End Sub
End Class
