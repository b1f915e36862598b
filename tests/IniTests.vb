Imports System.IO
Imports System.Text
Imports LanriZo.BrivoRa

Public Class IniTests
    ''' <summary>
    ''' Writing the same key twice must replace the value; a key never written reads as the given
    ''' default.
    ''' </summary>
    Private Shared Function WriteAndRead(ByVal sFile As String) As String
        GetS.WriteIniValue(sFile, "设置", "名称", "旧值")
        GetS.WriteIniValue(sFile, "设置", "名称", "新值")
        Assert.Equal("默认", GetS.ReadIniValue(sFile, "设置", "其他", "默认"))
        Return GetS.ReadIniValue(sFile, "设置", "名称", "默认")
    End Function

    <Fact>
    Public Sub WritesAndReadsAnAnsiFile()
        Dim sFile As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString & ".ini")
        Assert.Equal("新值", WriteAndRead(sFile))
        ' One section and one key remain, and the file decodes as UTF-8.
        Assert.Equal("[设置]" & vbCrLf & "名称=新值" & vbCrLf, File.ReadAllText(sFile, Encoding.UTF8))
        File.Delete(sFile)
    End Sub

    <Fact>
    Public Sub WritesAndReadsAUnicodeFile()
        ' A Unicode.txt file in the application folder switches INI writing to UTF-16 with a byte
        ' order mark; it is deleted in Finally so other tests write the default way.
        Dim sMark As String = Path.Combine(AppDomain.CurrentDomain.SetupInformation.ApplicationBase, "Unicode.txt")
        Dim sFile As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString & ".ini")
        File.WriteAllText(sMark, "")
        Try
            Assert.Equal("新值", WriteAndRead(sFile))
        Finally
            File.Delete(sMark)
        End Try
        Dim bytes As Byte() = File.ReadAllBytes(sFile)
        Assert.Equal(New Byte() {&HFF, &HFE}, bytes.Take(2).ToArray)
        Assert.Equal("[设置]" & vbCrLf & "名称=新值" & vbCrLf, Encoding.Unicode.GetString(bytes, 2, bytes.Length - 2))
        File.Delete(sFile)
    End Sub
End Class

Public Class GetPYTests
    <Fact>
    Public Sub GivesInitialsFromTheCodePage()
        ' Each Hanzi becomes its initial, ASCII stays as it is, and a full-width comma becomes *.
        Assert.Equal("ZGabc", GetS.GetPY("中国abc"))
        Assert.Equal("*", GetS.GetPY("，"))
    End Sub

    <Fact>
    Public Sub TakesAnOverrideFromHzpyIni()
        Dim sIni As String = GetS.MeBinPath() & "\Hzpy.Ini"
        ' The 拼音修正 section of Hzpy.Ini overrides a character's initial; the file is removed
        ' afterward so other tests use the code page alone.
        GetS.WriteIniValue(sIni, "拼音修正", "重", "C")
        Try
            Assert.Equal("CG", GetS.GetPY("重国"))
        Finally
            File.Delete(GetS.MeBinPath() & "/Hzpy.Ini")
        End Try
    End Sub
End Class
