Imports System.IO
Imports LanriZo.BrivoRa

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

Public Class BarCodeTests
    <Fact>
    Public Sub AppendsTheCheckDigit()
        ' The expected digit follows the EAN-13 rule: the odd positions sum to 20 and the even
        ' positions give 23×3=69, a total of 89, and 10−9 gives the 1 that getautotm appends.
        Assert.Equal("4006381333931", BarCode.getautotm("400638133393"))
    End Sub

    <Fact>
    Public Sub PadsAnOddLengthAndGivesZeroForARoundSum()
        ' Weighting the rightmost digit by 3 and alternating leftward gives 5×3+4+3×3+2+1×3=33, so
        ' 7. A leading zero adds nothing, and a sum of 0 must give 0, not 10.
        Assert.Equal("7", BarCode.getid("12345"))
        Assert.Equal("7", BarCode.getid("012345"))
        Assert.Equal("0", BarCode.getid("00"))
    End Sub
End Class

Public Class CdKeyCodecTests
    <Fact>
    Public Sub DecodesWithTheSameSeedOnly()
        ' Encoding must change the key, and decoding restores it only with the same seed string.
        Dim sKey As String = CdKeyCodec.EncodeCdKey("AB12-CD34", "LanriZo")
        Assert.NotEqual("AB12-CD34", sKey)
        Assert.Equal("AB12-CD34", CdKeyCodec.ReCdkeyV2(sKey, "LanriZo"))
        Assert.NotEqual("AB12-CD34", CdKeyCodec.ReCdkeyV2(sKey, "BrivoRa"))
    End Sub
End Class

Public Class GetFileTests
    <Fact>
    Public Sub CopiesANestedFolder()
        Dim sSrc As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString)
        Dim sDest As String = sSrc & "-copy"
        Directory.CreateDirectory(Path.Combine(sSrc, "sub"))
        File.WriteAllText(Path.Combine(sSrc, "sub", "a.txt"), "内容")
        Assert.True(GetFile.CopyDirectory(sSrc, sDest))
        Assert.True(GetFile.FileYes(Path.Combine(sDest, "sub", "a.txt")))
        Assert.Equal("内容", File.ReadAllText(Path.Combine(sDest, "sub", "a.txt")))
        Assert.True(GetFile.DirYes(sDest))
        Assert.False(GetFile.DirYes(sDest & "-none"))
        Assert.False(GetFile.FileYes(Path.Combine(sDest, "none.txt")))
        Directory.Delete(sSrc, True)
        Directory.Delete(sDest, True)
    End Sub

    <Fact>
    Public Sub SplitsAWindowsPath()
        ' The extension is the text after the last dot. GetFileName drops only that extension
        ' unless the second argument is Y, and MakePath adds one trailing backslash, leaving an
        ' empty path empty.
        Assert.Equal("txt", GetFile.GetFileEx("C:\a\b.txt"))
        Assert.Equal("", GetFile.GetFileEx("C:\a\b"))
        Assert.Equal("gz", GetFile.GetFileEx("C:\a\b.tar.gz"))
        Assert.Equal("b.tar", GetFile.GetFileName("C:\a\b.tar.gz"))
        Assert.Equal("b", GetFile.GetFileName("C:\a\b.txt"))
        Assert.Equal("b.txt", GetFile.GetFileName("C:\a\b.txt", "Y"))
        Assert.Equal("C:\a\", GetFile.GetFilePath("C:\a\b.txt"))
        Assert.Equal("C:\a\", GetFile.MakePath("C:\a"))
        Assert.Equal("C:\a\", GetFile.MakePath("C:\a\"))
        Assert.Equal("", GetFile.MakePath(""))
    End Sub

    <Fact>
    Public Sub MakesAndRemovesAFolder()
        Dim sDir As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString)
        GetFile.Mdir(sDir)
        Assert.True(Directory.Exists(sDir))
        GetFile.Deldir(sDir)
        Assert.False(Directory.Exists(sDir))
    End Sub

    <Fact>
    Public Sub ReplacesDBNullByType()
        Assert.Equal("", GetFile.CheckDBNull(DBNull.Value))
        ' DBNull becomes an empty string by default or zero for the numeric types; any other value
        ' comes back unchanged whatever type is asked for.
        Assert.Equal(0, GetFile.CheckDBNull(DBNull.Value, GetFile.enumObjectType.IntType))
        Assert.Equal(0.0, GetFile.CheckDBNull(DBNull.Value, GetFile.enumObjectType.DblType))
        Assert.Equal("x", GetFile.CheckDBNull("x", GetFile.enumObjectType.IntType))
    End Sub
End Class

Public Class GetRqToRqTests
    <Fact>
    Public Sub ListsTheMonthsAcrossAYearEnd()
        Const sMonths As String = "<201111><201112><201201><201202>"
        ' The months of both the start and the end dates are listed, days are ignored, and the
        ' year rolls over; both overloads must agree.
        Assert.Equal(sMonths, GetMsg.GetRqToRq("2011-11-15", "2012-02-01"))
        Assert.Equal(sMonths, GetMsg.GetRqToRq(New DateTime(2011, 11, 15), New DateTime(2012, 2, 1)))
    End Sub
End Class
