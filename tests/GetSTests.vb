Imports LanriZo.BrivoRa
Imports Microsoft.Win32

Public Class GetSStringTests
    <Fact>
    Public Sub FindsPairs()
        ' Only complete open-close pairs count, so the unclosed (c adds nothing and a lone ( gives
        ' 0; GetPartnew takes the pair by 1-based index and returns its last argument when there
        ' is no such pair.
        Assert.Equal(2, GetS.GetAllPart("(a)(b)(c", "(", ")"))
        Assert.Equal(0, GetS.GetAllPart("(a", "(", ")"))
        Assert.Equal("bc", GetS.GetPartnew("(a)(bc)", 2, "(", ")", "x"))
        Assert.Equal("x", GetS.GetPartnew("(a)(bc)", 3, "(", ")", "x"))
    End Sub

    <Fact>
    Public Sub SplitsFieldsWithFallbacks()
        ' Fields are 1-based. An empty or missing field gives a fallback by the type letter: 0 for
        ' N, 9999-12-01 for D, empty for V. An empty source gives an empty string even for N.
        Assert.Equal("b", GetS.Getstring("a,b,,d", 2, ",", "N"))
        Assert.Equal("0", GetS.Getstring("a,b,,d", 3, ",", "N"))
        Assert.Equal("9999-12-01", GetS.Getstring("a,b,,d", 5, ",", "D"))
        Assert.Equal("", GetS.Getstring("a,b,,d", 3, ",", "V"))
        Assert.Equal("", GetS.Getstring("", 1, ",", "N"))
        Assert.Equal(3, GetS.GetAll("C:\App\bin", "\"))
        Assert.Equal(0, GetS.GetAll("  ", "\"))
        Assert.Equal(New Char() {"a"c, "b"c}, GetS.ConvertStringArray("ab"))
    End Sub

    <Fact>
    Public Sub FindsAnItemInAList()
        ' Matching ignores case but not spaces, so the item " b" does not match b; the separator
        ' defaults to a comma.
        Assert.True(GetS.InList("a,B,c", "b"))
        Assert.False(GetS.InList("a, b", "b"))
        Assert.True(GetS.InList("a;b", "b", ";"))
    End Sub

    <Fact>
    Public Sub ConvertsNullsAndQuotes()
        ' The apostrophe is removed, not doubled, before the value is wrapped in single quotes;
        ' Nothing becomes a pair of quotes.
        Assert.Equal("'OBrien'", GetS.QuoteCsvField("O'Brien"))
        Assert.Equal("''", GetS.QuoteCsvField(Nothing))
        Assert.Equal("", GetS.NullToEmptyString(DBNull.Value))
        Assert.Equal("", GetS.NullToEmptyString(Nothing))
        Assert.Equal(5, GetS.NullToEmptyString(5))
        ' CNT returns numeric text as the same string, and 0 for text that is not a number or for
        ' DBNull.
        Assert.Equal("12", GetS.CNT("12"))
        Assert.Equal(0, GetS.CNT("x"))
        Assert.Equal(0, GetS.CNT(DBNull.Value))
    End Sub

    <Fact>
    Public Sub PadsAndMeasuresHanzi()
        ' Padding goes on the left unless the fourth argument is H, and a value already longer
        ' than the width is not cut.
        Assert.Equal("00042", GetS.BcString("42", 5, "0"))
        Assert.Equal("42000", GetS.BcString("42", 5, "0", "H"))
        Assert.Equal("123456", GetS.BcString("123456", 5, "0"))
        ' A Hanzi counts as two columns, so 中a measures 3 and padding it to 5 adds two spaces.
        Assert.Equal("中a  ", GetS.BcStringV2("中a", 5, " ", "H"))
        Assert.Equal(3, GetS.GetHanAwareLength("中a"))
        Assert.Equal(3, GetS.HzLenV2("中a"))
        Assert.Equal("007", GetS.AutoBh("7", "0", 3))
        Assert.Equal("1234", GetS.AutoBh("1234", "0", 3))
    End Sub
End Class

Public Class GetSDateAndMoneyTests
    <Fact>
    Public Sub FindsTheLastDayOfAMonth()
        ' 2012 is a leap year and 2011 is not; AddDate crosses the year end both ways.
        Assert.Equal("2012-02-29", GetS.GetLastRq("201202"))
        Assert.Equal("2011-02-28", GetS.GetLastRq("201102"))
        Assert.Equal("2012-01-01", GetS.AddDate("2011-12-31", 1))
        Assert.Equal("2011-12-30", GetS.AddDate("2011-12-31", -1))
    End Sub

    <Fact>
    Public Sub WritesAmountsInCapitals()
        ' Zero gives a single space. A run of inner zeros reads as one 零, and no 整 is appended. A
        ' zero jiao is skipped before fen, and an amount under one yuan has no 元.
        Assert.Equal(" ", GetS.AmountToChineseUpper(0))
        Assert.Equal("负伍元", GetS.AmountToChineseUpper(-5))
        Assert.Equal("壹仟零伍元叁角", GetS.AmountToChineseUpper(1005.3))
        Assert.Equal("壹万零伍元", GetS.AmountToChineseUpper(10005))
        Assert.Equal("壹拾万元", GetS.AmountToChineseUpper(100000))
        Assert.Equal("壹元伍分", GetS.AmountToChineseUpper(1.05))
        Assert.Equal("伍角", GetS.AmountToChineseUpper(0.5))
    End Sub
End Class

Public Class GetSPathTests
    <Fact>
    Public Sub AnswersWithTheStartupFolder()
        ' The startup folder must contain no backslash, and every path helper is expected to give
        ' it unchanged; OS_Version answers empty here.
        Dim sStartup As String = System.Windows.Forms.Application.StartupPath
        Assert.DoesNotContain("\", sStartup)
        Assert.Equal(sStartup, GetS.MeAppPath())
        Assert.Equal(sStartup, GetS.MeBinPath())
        Assert.Equal(sStartup, GetS.MeBinPath2008())
        Assert.Equal(sStartup, GetS.MePath())
        Assert.Equal(GetType(GetS).Assembly.Location, GetS.MeAppName())
        Assert.Equal("", GetS.OS_Version())
    End Sub
End Class

Public Class GetSRegistryTests
    Private Const sKey As String = "SOFTWARE\LanriZoBrivoRaTests"

    <Fact>
    Public Sub WritesReadsAndDeletesAValue()
        ' Rreg sets sErr on each call: empty after a successful read, and the quoted message once
        ' the value has been deleted.
        Dim sErr As String = ""
        Assert.True(GetS.WReg(RegistryHive.CurrentUser, sKey, "名称", "值"))
        Assert.Equal("值", GetS.Rreg(RegistryHive.CurrentUser, sKey, "名称", sErr))
        Assert.Equal("", sErr)
        GetS.Dreg(RegistryHive.CurrentUser, sKey, "名称")
        Assert.Null(GetS.Rreg(RegistryHive.CurrentUser, sKey, "名称", sErr))
        Assert.Equal("No value found for requested registry key", sErr)
        GetS.DregAll(RegistryHive.CurrentUser, "SOFTWARE", "LanriZoBrivoRaTests")
        Assert.Null(Registry.CurrentUser.OpenSubKey(sKey))
    End Sub

    <Fact>
    Public Sub CreatesAndReadsAKeyOfTheMachine()
        ' NewReg with one argument creates the key under SOFTWARE of the machine hive, and GetReg
        ' reads from there, giving empty text for a missing value.
        GetS.NewReg("LanriZoBrivoRaTests")
        Assert.NotNull(Registry.LocalMachine.OpenSubKey(sKey))
        Assert.True(GetS.WReg(RegistryHive.LocalMachine, sKey, "版本", "2"))
        Assert.Equal("2", GetS.GetReg("LanriZoBrivoRaTests", "版本"))
        Assert.Equal("", GetS.GetReg("LanriZoBrivoRaTests", "none"))
        ' With a second argument, the key is made under that path instead, and GetReg takes the
        ' same path as its third argument.
        GetS.NewReg("Sys", sKey)
        Assert.True(GetS.WReg(RegistryHive.LocalMachine, sKey & "\Sys", "端口", "8080"))
        Assert.Equal("8080", GetS.GetReg("Sys", "端口", sKey))
        GetS.DregAll(RegistryHive.LocalMachine, sKey, "Sys")
        GetS.DregAll(RegistryHive.LocalMachine, "SOFTWARE", "LanriZoBrivoRaTests")
    End Sub
End Class

Public Class GetSGuidTests
    <Fact>
    Public Sub GivesTheAssemblyGuidAndNewOnes()
        Dim oGuid As New Guid("3f8525fa-a7ba-4ba2-8d63-0258c4d83c8f")
        ' GetAppGuid reads the Guid of the given type's assembly; GetUniqueId gives a new Guid in
        ' its default text form on each call.
        Assert.Equal(oGuid, GetS.GetAppGuid(GetType(GetS)))
        Assert.Equal(oGuid.ToString, GetS.GetAppGuidString(GetType(GetS)))
        Assert.NotEqual(GetS.GetUnique(), GetS.GetUnique())
        Dim sId As String = GetS.GetUniqueId()
        Assert.Equal(sId, New Guid(sId).ToString)
        Assert.NotEqual(sId, GetS.GetUniqueId())
    End Sub
End Class
