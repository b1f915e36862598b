' Static helpers for desktop and web code. They find program folders, read and write INI files and
' registry values, slice delimited strings, pad and measure text, turn money amounts into Chinese
' capital numerals, derive pinyin initials, do date arithmetic and make GUIDs. The folder helpers
' rebuild the startup path by counting its segments with GetAll and pulling each one back with
' Getstring. GetPY reads per-character overrides through ReadIniValue from an INI file in the
' folder that MeBinPath returns. WriteIniValue and ReadIniValue pick the wide or ANSI profile API
' by checking, on every call, whether Unicode.txt exists in the application base folder, so both
' must see the same answer for a file to be read back as written.
Option Explicit On
Option Strict Off
Imports System.Web.UI
Imports Microsoft.Win32
Imports System.Management
Imports System.Web
Public Class GetS
    'INI文件操作
    Private Declare Unicode Function WritePrivateProfileStringW Lib "kernel32" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private Declare Unicode Function GetPrivateProfileStringW Lib "kernel32" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' ANSI counterparts, used whenever Unicode.txt is absent, so INI text goes through the system
    ''' ANSI code page.
    ''' </summary>
    Private Declare Ansi Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName$, ByVal lpDefault$, ByVal lpReturnedString$, ByVal nSize As Integer, ByVal lpFileName$) As Integer
    Private Declare Ansi Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName$, ByVal lpKeyName$, ByVal lpString$, ByVal lpFileName$) As Integer

    ''' <summary>
    ''' 返回程序二进制文件路径 
    ''' </summary>
    ''' <returns>String</returns>
    Public Shared Function MeBinPath() As String
        ' Gives the parent of the startup folder. GetAll counts the backslash-separated segments,
        ' the loop re-joins all but the last with a trailing backslash, and the Mid call strips
        ' that trailing backslash. Example: "C:\App\bin" has 3 segments, the loop builds
        ' "C:\App\", and the result is "C:\App". A path with one segment or none comes back
        ' unchanged.
        Dim oPath As String = System.Windows.Forms.Application.StartupPath
        Dim iP As Int16 = GetAll(oPath, "\")
        Dim iIn As Int16, a As String

        If iP <= 1 Then
            Return oPath
        End If
        a = ""
        For iIn = 1 To iP - 1
            Dim b = Getstring(oPath, iIn, "\", "")
            a = a & b & "\"
        Next
        If Len(oPath) > 0 Then
            oPath = Mid(a, 1, Len(a) - 1)
        End If
        Return oPath

    End Function
    ''' <summary>
    ''' 返回程序二进制文件路径 
    ''' </summary>
    ''' <param name="Pl">page对象</param>
    ''' <param name="sServer">服务器</param>
    ''' <returns>String</returns>
    Public Shared Function MeBinPath(ByVal Pl As System.Web.UI.Page, Optional ByVal sServer As String = "私服") As String
        ' Request.ApplicationPath is the site's virtual root. It is returned only when sServer
        ' equals the default literal; any other sServer gives an empty string.
        Dim oPath As String = Pl.Request.ApplicationPath

        If sServer = "私服" Then
            Return oPath
        Else
            Return ""
        End If
    End Function


    Public Shared Function MeAllPath(ByVal Pl As System.Web.UI.Page) As String
        ' MapPath("~") gives the physical folder of the site root, and its backslashes become
        ' forward slashes, so "D:\site" becomes "D:/site".
        Dim oPath As String = Pl.Server.MapPath("~")
        oPath = Replace(oPath, "\", "/")
        Return oPath
    End Function


    ''' <summary>
    ''' 返回程序二进制文件路径 
    ''' </summary>
    ''' <param name="iPath">iPath层次</param>
    ''' <returns>String</returns>
    Public Shared Function MeBinPath2008(Optional ByVal iPath As Int16 = 2) As String
        ' Like MeBinPath, but it drops the last iPath segments instead of one. With the default of
        ' 2, "C:\App\bin\Debug" has 4 segments, the loop keeps segments 1 and 2, and the result is
        ' "C:\App".
        Dim oPath As String = System.Windows.Forms.Application.StartupPath
        Dim iP As Int16 = GetAll(oPath, "\")
        Dim iIn As Int16, a As String

        If iP <= 1 Then
            Return oPath
        End If
        a = ""
        For iIn = 1 To iP - iPath
            Dim b = Getstring(oPath, iIn, "\", "")
            a = a & b & "\"
        Next
        If Len(oPath) > 0 Then
            oPath = Mid(a, 1, Len(a) - 1)
        End If
        Return oPath

    End Function
    Public Shared Function MeAppPath() As String
        ' Unlike MeBinPath, this returns the startup folder itself without walking up a level.
        Return System.Windows.Forms.Application.StartupPath
    End Function
    Public Shared Function MePath() As String
        ' Produces the same parent-folder result as MeBinPath through a single exit point; a path
        ' with at most one segment is returned as is.
        Dim oPath As String = System.Windows.Forms.Application.StartupPath
        Dim iP As Int16 = GetAll(oPath, "\")
        Dim iIn As Int16, a As String = ""

        If iP <= 1 Then
            a = oPath
        Else
            For iIn = 1 To iP - 1
                Dim b = Getstring(oPath, iIn, "\", "")
                a = a & b & "\"
            Next

            a = Mid(a, 1, Len(a) - 1)
        End If
        Return a
    End Function
    Public Shared Function MeAppName() As String
        ' Location is the full file path of the assembly that contains GetS, which can differ from
        ' the host executable when this class is in a library.
        Return System.Reflection.Assembly.GetExecutingAssembly.Location
    End Function
    ''' <summary>
    ''' Opening a StreamWriter in append mode with Encoding.Unicode creates the file when it is
    ''' missing, and closing it flushes the UTF-16 byte order mark, so the wide profile API then
    ''' keeps the file in Unicode. Any exception is swallowed, so a failed create is silent and the
    ''' caller's write still goes ahead.
    ''' </summary>
    Private Shared Sub CreateUnicodeFile(ByVal filename As String)
        Dim writer As System.IO.StreamWriter = Nothing
        Try
            writer = New System.IO.StreamWriter(filename, True, System.Text.Encoding.Unicode)
        Catch ex As Exception

        Finally
            If writer IsNot Nothing Then
                writer.Close()
                writer.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' 写入ini
    ''' </summary>
    ''' <param name="Section">分类</param>
    ''' <param name="key">key</param>
    ''' <param name="Value">写入的值</param>
    Public Shared Sub WriteIniValue(ByVal filename As String, ByVal Section As String, ByVal key As String, ByVal Value As String)
        Dim appPath As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase
        ' The marker file is looked up again on every call, so adding or removing it switches the
        ' encoding for all later INI reads and writes.
        If My.Computer.FileSystem.FileExists(appPath + "\Unicode.txt") Then
            ' The file is pre-created only on the Unicode path; on the ANSI path the API creates a
            ' missing file itself.
            If Not My.Computer.FileSystem.FileExists(filename) Then CreateUnicodeFile(filename)
            WritePrivateProfileStringW(Section, key, Value, filename)
        Else
            Dim sValues As String = New String(" ", 2048)
            ' The ANSI write sends the value with an explicit null character appended; the API's
            ' return value is ignored on both paths, so failures are not reported.
            sValues = Value & vbNullChar
            WritePrivateProfileString(Section, key, sValues, filename)
        End If
    End Sub
    ''' <summary>
    ''' 读取Ini
    ''' </summary>
    ''' <param name="filename">文件</param>
    ''' <param name="Section">分类</param>
    ''' <param name="key">key</param>
    ''' <param name="idefault">默认值</param>
    Public Shared Function ReadIniValue(ByVal filename As String, ByVal Section As String, ByVal key As String, ByVal idefault As String) As String
        Dim appPath As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase
        If My.Computer.FileSystem.FileExists(appPath + "\Unicode.txt") Then

            Dim sReadValue As String
            Dim sValue As String
            Dim l As Long
            sReadValue = New String(" ", 2048)
            ' The API copies the key's value, or idefault when the section or key is missing, into
            ' the 2048-space buffer and ends it with a null character.
            GetPrivateProfileStringW(Section, key, idefault, sReadValue, 2048, filename)
            ' The text ends at the first null, and Trim then removes the padding. Example: value
            ' "abc" fills the buffer as "abc", a null, then spaces, so l is 4 and the result is
            ' "abc". Spaces at either end of a stored value are removed as well.
            l = InStr(sReadValue, vbNullChar)
            sValue = Trim$(Mid(sReadValue, 1, l - 1))
            Return sValue
        Else
            Dim sReadValue As String
            Dim sValue As String
            Dim l As Long
            sReadValue = New String(" ", 2048)
            ' Same buffer-and-null scheme as the Unicode branch, but the bytes are converted
            ' through the ANSI code page.
            GetPrivateProfileString(Section, key, idefault, sReadValue, 2048, filename)
            l = InStr(sReadValue, vbNullChar)
            sValue = Trim$(Mid(sReadValue, 1, l - 1))
            Return sValue
        End If
    End Function

    ''' <summary>
    ''' 写入注册表 
    ''' </summary>
    ''' <param name="ParentKeyHive">主键目录 LocalMachine、CurrentUser</param>
    ''' <param name="SubKeyName">注册表键职称目录</param>
    ''' <param name="ValueName">键值name</param>
    ''' <param name="Value">键值value</param>
    ''' <returns>返回布尔值</returns> 
    ''' <example>
    ''' GetS.WReg(Microsoft.Win32.RegistryHive.CurrentUser, "SOFTWARE\MyApp\Setup", "程序名", "oXe")
    ''' </example>
    Public Overloads Shared Function WReg(ByVal ParentKeyHive As Microsoft.Win32.RegistryHive, ByVal SubKeyName As String, ByVal ValueName As String, ByVal Value As Object) As Boolean

        Dim SubRegistryKey As Microsoft.Win32.RegistryKey = Nothing
        Dim ParentRegistryKey As Microsoft.Win32.RegistryKey = Nothing
        Try
            ' Maps the RegistryHive enum to the matching root key. A hive value with no Case
            ' leaves ParentRegistryKey as Nothing, and the following call throws; that exception
            ' is caught and the function returns False.
            Select Case ParentKeyHive
                Case RegistryHive.ClassesRoot
                    ParentRegistryKey = Microsoft.Win32.Registry.ClassesRoot
                Case RegistryHive.CurrentConfig
                    ParentRegistryKey = Microsoft.Win32.Registry.CurrentConfig
                Case RegistryHive.CurrentUser
                    ParentRegistryKey = Microsoft.Win32.Registry.CurrentUser
                Case RegistryHive.DynData
                    ParentRegistryKey = Microsoft.Win32.Registry.DynData
                Case RegistryHive.LocalMachine
                    ParentRegistryKey = Microsoft.Win32.Registry.LocalMachine
                Case RegistryHive.PerformanceData
                    ParentRegistryKey = Microsoft.Win32.Registry.PerformanceData
                Case RegistryHive.Users
                    ParentRegistryKey = Microsoft.Win32.Registry.Users
            End Select

            ' The key is opened writable first and created only when it does not exist, so
            ' existing values under it are kept. SetValue picks the registry value type from the
            ' runtime type of Value.
            SubRegistryKey = ParentRegistryKey.OpenSubKey(SubKeyName, True)

            If SubRegistryKey Is Nothing Then
                SubRegistryKey = ParentRegistryKey.CreateSubKey(SubKeyName)
            End If

            SubRegistryKey.SetValue(ValueName, Value)
            ' The function name doubles as the result variable. It is True only when SetValue
            ' finished; any exception, including access denied on a protected hive, makes it
            ' False, and the Finally block closes the subkey in both cases.
            WReg = True
        Catch ex As Exception
            WReg = False
        Finally
            If Not SubRegistryKey Is Nothing Then SubRegistryKey.Close()
        End Try
        Return WReg
    End Function
    ''' <summary>
    ''' 保存到注册表
    ''' </summary>
    ''' <param name="sMain">SYSTEM|SOFTWARE</param>
    Public Shared Sub NewReg(ByVal sKey As String, Optional ByVal sMain As String = "SOFTWARE")
        Dim ryKey As Microsoft.Win32.RegistryKey
        ' There is no error handling, so a missing sMain key (OpenSubKey returns Nothing) or a
        ' lack of write access to HKEY_LOCAL_MACHINE raises an exception to the caller.
        ' CreateSubKey leaves an existing sKey untouched, and the new key is closed at once.
        ryKey = Registry.LocalMachine.OpenSubKey(sMain, True)
        ryKey.CreateSubKey(sKey).Close()
        ryKey.Close()

    End Sub

    ''' <summary>
    ''' 获取注册表
    ''' </summary>
    ''' <param name="sMain">SYSTEM|SOFTWARE</param>
    Public Shared Function GetReg(ByVal sKey As String, ByVal sGet As String, Optional ByVal sMain As String = "SOFTWARE") As String
        ' Any failure, including a missing key or value, returns an empty string.
        Dim ryKey As Microsoft.Win32.RegistryKey
        Dim sValue As String = ""
        Try
            sValue = ""
            ' The key is opened read-only under HKEY_LOCAL_MACHINE, and the path is built as
            ' sMain, a backslash, then sKey.
            ryKey = Registry.LocalMachine.OpenSubKey(sMain & "\" & sKey)
            ' GetValue returns the empty-string default when the value name is absent. With Option
            ' Strict Off, a non-string value such as a DWORD is converted to its string form on
            ' assignment.
            sValue = ryKey.GetValue(sGet, "")
            ryKey.Close()
            Return sValue
        Catch ex As Exception
            Return sValue
        End Try
    End Function
    ''' <summary>
    ''' 删除注册表
    ''' </summary>
    ''' <param name="hive">hive</param>
    ''' <param name="key">key</param>
    ''' <param name="ValueName">cValueName</param>
    Public Shared Sub Dreg(ByVal hive As RegistryHive, ByVal key As String, ByVal ValueName As String)
        Dim RgKey As RegistryKey = Nothing
        Dim ParentRegistryKey As RegistryKey = Nothing
        ' Same hive mapping as WReg. Here there is no Try, so an unmapped hive or a denied
        ' write-open throws to the caller.
        Select Case hive
            Case RegistryHive.ClassesRoot
                RgKey = Registry.ClassesRoot
            Case RegistryHive.CurrentConfig
                RgKey = Registry.CurrentConfig
            Case RegistryHive.CurrentUser
                RgKey = Registry.CurrentUser
            Case RegistryHive.DynData
                RgKey = Registry.DynData
            Case RegistryHive.LocalMachine
                RgKey = Registry.LocalMachine
            Case RegistryHive.PerformanceData
                RgKey = Registry.PerformanceData
            Case RegistryHive.Users
                RgKey = Registry.Users
        End Select

        ' A missing key is silently ignored. DeleteValue with throwOnMissingValue set to False
        ' also ignores a missing value, so the call is idempotent.
        ParentRegistryKey = RgKey.OpenSubKey(key, True)
        If Not ParentRegistryKey Is Nothing Then
            ParentRegistryKey.DeleteValue(ValueName, False)
            ParentRegistryKey.Close()
        End If
    End Sub


    ''' <summary>
    ''' hive主键
    ''' key 字建
    ''' sonkey子建
    ''' </summary>
    Public Shared Sub DregAll(ByVal hive As RegistryHive, ByVal key As String, ByVal SonKey As String)
        Dim RgKey As RegistryKey = Nothing
        Dim ParentRegistryKey As RegistryKey = Nothing
        Select Case hive
            Case RegistryHive.ClassesRoot
                RgKey = Registry.ClassesRoot
            Case RegistryHive.CurrentConfig
                RgKey = Registry.CurrentConfig
            Case RegistryHive.CurrentUser
                RgKey = Registry.CurrentUser
            Case RegistryHive.DynData
                RgKey = Registry.DynData
            Case RegistryHive.LocalMachine
                RgKey = Registry.LocalMachine
            Case RegistryHive.PerformanceData
                RgKey = Registry.PerformanceData
            Case RegistryHive.Users
                RgKey = Registry.Users
        End Select

        ParentRegistryKey = RgKey.OpenSubKey(key, True)
        If Not ParentRegistryKey Is Nothing Then
            ' DeleteSubKey removes only a subkey that has no children of its own; one with
            ' children makes it throw, and nothing here catches that. A missing SonKey is ignored
            ' because the second argument is False.
            ParentRegistryKey.DeleteSubKey(SonKey, False)
            ParentRegistryKey.Close()
        End If
    End Sub


    ''' <summary>
    ''' 读取注册表
    ''' </summary>
    ''' <param name="Hive">主键root:HKLM</param>
    ''' <param name="ErrInfo">错误信息</param>
    ''' <example>GetS.Rreg(Microsoft.Win32.RegistryHive.LocalMachine, "SOFTWARE\POS\Database", "OraConnStr")</example>
    Public Overloads Shared Function Rreg(ByVal Hive As Microsoft.Win32.RegistryHive, ByVal Key As String, ByVal ValueName As String, Optional ByRef ErrInfo As String = "") As String
        Dim SubRegistryKey As Microsoft.Win32.RegistryKey = Nothing
        Dim ParentRegistryKey As Microsoft.Win32.RegistryKey = Nothing

        Dim sReturn As String = ""
        ' The hive mapping sits outside the Try, but an unmapped hive still fails inside it at
        ' OpenSubKey, and the exception message ends up in ErrInfo.
        Select Case Hive
            Case RegistryHive.ClassesRoot
                ParentRegistryKey = Microsoft.Win32.Registry.ClassesRoot
            Case RegistryHive.CurrentConfig
                ParentRegistryKey = Microsoft.Win32.Registry.CurrentConfig
            Case RegistryHive.CurrentUser
                ParentRegistryKey = Microsoft.Win32.Registry.CurrentUser
            Case RegistryHive.DynData
                ParentRegistryKey = Microsoft.Win32.Registry.DynData
            Case RegistryHive.LocalMachine
                ParentRegistryKey = Microsoft.Win32.Registry.LocalMachine
            Case RegistryHive.PerformanceData
                ParentRegistryKey = Microsoft.Win32.Registry.PerformanceData
            Case RegistryHive.Users
                ParentRegistryKey = Microsoft.Win32.Registry.Users
        End Select
        Try
            ' The key is opened read-only. A missing key leaves sReturn as the empty string, while
            ' a missing value makes GetValue return Nothing, so sReturn becomes Nothing.
            SubRegistryKey = ParentRegistryKey.OpenSubKey(Key)
            If Not (SubRegistryKey Is Nothing) Then
                sReturn = CType(SubRegistryKey.GetValue(ValueName), String)
            End If
        Catch exc As Exception
            ErrInfo = exc.Message
        Finally
            If Not (SubRegistryKey Is Nothing) Then SubRegistryKey.Close()
            ' ErrInfo is ByRef. It gets the exception message on failure, or the not-found text
            ' when nothing was read; VB compares Nothing equal to "", so the missing-value case is
            ' covered too. A caller that passes a non-empty ErrInfo suppresses the not-found
            ' message.
            If ErrInfo = "" And sReturn = "" Then
                ErrInfo = "No value found for requested registry key"
            End If
        End Try
        Return sReturn
    End Function

    ''' <summary>
    ''' Counts non-overlapping Cpart1...Cpart2 pairs from left to right, ignoring case. Example:
    ''' "[a][b]" with "[" and "]" gives 2. If either marker is absent anywhere in the string, the
    ''' result is 0 at once.
    ''' </summary>
    Public Shared Function GetAllPart(ByVal CString As String, ByVal Cpart1 As String, ByVal Cpart2 As String) As Integer
        Dim igz As Integer, ngt As Integer, ntime As Integer
        Dim iLong1 As Integer
        ntime = 0
        iLong1 = Len(Cpart1)
        Dim iLong2 As Integer = Len(Cpart2)

        If InStr(1, CString, Cpart1, CompareMethod.Text) = 0 Or InStr(1, CString, Cpart2, CompareMethod.Text) = 0 Then
            GetAllPart = 0
            Exit Function
        End If

        igz = 1
        ngt = 1

        Do While ngt <> 0
            ' InStr returns 0 on a miss, so the sum equals the marker length exactly when nothing
            ' was found; that test ends the loop. On a hit, igz moves past the marker and the next
            ' search starts after it.
            igz = InStr(igz, CString, Cpart1, CompareMethod.Text) + iLong1

            If igz - iLong1 = 0 Then
                ngt = 0
                Continue Do
            End If

            igz = InStr(igz, CString, Cpart2, CompareMethod.Text) + iLong2
            If igz - iLong2 = 0 Then
                ngt = 0
                Continue Do
            End If

            ntime = ntime + 1
        Loop

        GetAllPart = ntime
    End Function

    ''' <summary>
    ''' Returns the text between the Nwz-th pair of markers, counting from 1 and ignoring case, or
    ''' Cdefault when there are fewer pairs, Nwz is below 1, or a marker never occurs. Example:
    ''' "&lt;a&gt;&lt;bc&gt;" with "&lt;" and "&gt;" gives "a" for Nwz 1 and "bc" for Nwz 2.
    ''' </summary>
    Public Shared Function GetPartnew(ByVal CString As String, ByVal Nwz As Integer, ByVal Cpart1 As String, ByVal Cpart2 As String, ByVal Cdefault As String) As String
        Dim igz As Integer, ngt As Integer, ntime As Integer, i1 As Integer, I2 As Integer, iLong1 As Integer
        GetPartnew = Cdefault
        ntime = 1
        iLong1 = Len(Cpart1)
        Dim iLong2 As Integer = Len(Cpart2)

        If InStr(1, CString, Cpart1, vbTextCompare) = 0 Or InStr(1, CString, Cpart2, vbTextCompare) = 0 Then
            GetPartnew = Cdefault
            Exit Function
        End If

        igz = 1
        ngt = 1

        Do While ngt <> 0
            igz = InStr(igz, CString, Cpart1, vbTextCompare) + iLong1
            If igz - iLong1 = 0 Then
                ngt = 0
                Continue Do
            End If
            ' i1 is the first character after the opening marker, and I2 is the position of the
            ' closing marker, so the Mid call takes exactly the enclosed text. The scan runs to
            ' the end of the string even after the wanted pair is found.
            i1 = igz
            igz = InStr(igz, CString, Cpart2, vbTextCompare) + iLong2
            If igz - iLong2 = 0 Then
                ngt = 0
                Continue Do
            End If
            I2 = igz - iLong2
            If ntime = Nwz Then
                GetPartnew = Mid(CString, i1, I2 - i1)
            End If
            ntime = ntime + 1
        Loop

    End Function

    ''' <summary>
    ''' Returns field number ntime, counting from 1, of CString split on cen. The separator is first
    ''' replaced with a backtick and the split is on backticks, so a backtick already in the input
    ''' also starts a new field.
    ''' </summary>
    Public Shared Function Getstring(ByVal CString As String, ByVal ntime As Integer, ByVal cen As String, ByVal nn As String) As String

        Dim i As Integer
        Dim cc As String = ""

        i = 0
        Dim aLine() As String
        Dim sTem As String

        sTem = Replace(CString, cen, "`")
        ' VB's Replace returns Nothing for an empty input string, which this check turns into "".
        If sTem Is Nothing Then
            Return ""
        End If
        aLine = sTem.Split("`")
        For Each ss As String In aLine
            i += 1
            If i = ntime Then
                cc = ss
                Exit For
            End If

        Next
        'Type nn
        If cc = "" Then
            ' An empty or out-of-range field is replaced by the fallback for type code nn: "V"
            ' gives "", "N" gives "0", and "D" gives a fixed date string. Any other code returns
            ' the empty field. Example: ("a,b,,d", 3, ",", "N") gives "0".
            Select Case nn
                Case "V"
                    Return ""
                Case "N"
                    Return "0"
                Case "D"
                    Return "9999-12-01"
            End Select
        End If
        Return cc
    End Function

    '打散字符暂存于数组inarray
    Public Shared Function GetAll(ByVal CString As String, ByVal cset As String) As Integer
        ' Counts fields the way Getstring numbers them, including empty ones, so "C:\App\" gives
        ' 3. Empty or whitespace-only input gives 0; a Nothing input throws on Trim.
        If CString.Trim.Length <= 0 Then Return 0
        Dim sTem As String
        sTem = Replace(CString, cset, "`")
        Return sTem.Split("`").Length
    End Function

    Public Shared Function ConvertStringArray(ByVal cSet As String) As Char()
        Dim I As Integer
        ' The array is sized to the string length, so an empty cSet yields a zero-length array;
        ' each slot gets the matching character.
        Dim myStringArray(Len(cSet) - 1) As Char
        For I = 0 To cSet.Length - 1
            myStringArray(I) = Mid(cSet, I + 1, 1)
        Next
        ConvertStringArray = myStringArray
    End Function

    Public Shared Function QuoteCsvField(ByVal o As Object) As String
        Dim sTemp As String
        If o Is Nothing Then
            sTemp = ""
        Else
            sTemp = CType(o, String)
        End If
        ' Every single quote is removed rather than doubled before the value is wrapped in single
        ' quotes, so "O'Brien" becomes 'OBrien' and Nothing becomes ''.
        QuoteCsvField = "'" & Replace(sTemp, "'", "") & "'"
    End Function

    Public Shared Function NullToEmptyString(ByVal sCheck) As Object
        ' The parameter is untyped and so is Object. DBNull and Nothing both become ""; anything
        ' else is returned as the same object.
        If IsDBNull(sCheck) Or IsNothing(sCheck) Then
            Return ""
        Else
            Return sCheck
        End If
    End Function

    Public Shared Function CNT(ByVal sCheck) As Object

        ' Anything IsNumeric rejects becomes the Integer 0. An accepted value is returned as it
        ' came in, so a numeric string such as "12" stays a string.
        If Not IsNumeric(sCheck) Then Return 0
        If IsDBNull(sCheck) Or IsNothing(sCheck) Then
            Return 0
        Else
            Return sCheck
        End If
    End Function

    ''' <summary>
    ''' Turns a yyyyMM string into the last day of that month as yyyy-MM-dd. It steps one day at a
    ''' time from the 1st with AddDate until the month part changes, then steps back one day.
    ''' Example: "201102" walks from 2011-02-01 to 2011-03-01 and returns "2011-02-28". A month that
    ''' CDate cannot parse throws.
    ''' </summary>
    Public Shared Function GetLastRq(ByVal sMonth As String) As String
        'sMonth:201109--->EnMonth='2011-09-01'
        Dim EnMonth, CMonth, CM, X, nMonth As String
        Dim sYear As String
        sYear = Mid(sMonth, 1, 4)
        nMonth = Mid(sMonth, 5, 2)
        CMonth = "01"
        EnMonth = sYear & "-" & nMonth & "-" & CMonth
        X = "Y"
        Do While X = "Y"
            CM = AddDate(EnMonth, 1)
            nMonth = Replace(Mid(CM, 1, 7), "-", "")
            If nMonth <> sMonth Then
                X = "N"
            End If
            EnMonth = CM
        Loop

        GetLastRq = AddDate(EnMonth, -1)
    End Function

    Public Shared Function GetPY(ByVal strParmeter As String) As String
        Dim retstr As String = ""
        Dim I As Long
        Dim Code As Short
        ' Each character is first looked up in this INI file, which sits in the folder MeBinPath
        ' returns, so every character costs one ReadIniValue call.
        Dim UserDefined As String = GetS.MeBinPath() & "\Hzpy.Ini"
        Dim One As String, retstr2 As String
        Dim Long1 As Long
        If strParmeter = "" Then
            retstr = ""
        Else
            Long1 = Len(strParmeter)
            For I = 1 To Long1
                ' Asc converts through the system's ANSI code page, so the ranges below depend on
                ' that code page. A character that would not fit in a Short would fail this
                ' assignment.
                Code = Asc(Mid(strParmeter, I, 1))
                One = Mid(strParmeter, I, 1)   '保存汉字的汉字
                retstr2 = ""
                retstr2 = GetS.ReadIniValue(UserDefined, "拼音修正", One, "") '读用户自定义的设置

                ' An INI override wins and may contain several letters. Otherwise the character's
                ' code is checked against ranges bounded by the codes of the boundary characters,
                ' in ascending order, and the first match decides the letter.
                If retstr2 <> "" Then    '如果配置文件里有相应汉字的字母，则直接取得结果
                    retstr = retstr & retstr2
                Else
                    '保存判断出的汉字的拼音
                    If Code < Asc("啊") Then
                        retstr = retstr & "*"
                    ElseIf (Code >= Asc("啊")) And Code < Asc("芭") Then
                        retstr = retstr & "A"
                    ElseIf (Code >= Asc("芭")) And Code < Asc("擦") Then
                        retstr = retstr & "B"
                    ElseIf (Code >= Asc("擦")) And Code < Asc("搭") Then
                        retstr = retstr & "C"
                    ElseIf (Code >= Asc("搭")) And Code < Asc("蛾") Then
                        retstr = retstr & "D"
                    ElseIf (Code >= Asc("蛾")) And Code < Asc("发") Then
                        retstr = retstr & "E"
                    ElseIf (Code >= Asc("发")) And Code < Asc("噶") Then
                        retstr = retstr & "F"
                    ElseIf (Code >= Asc("噶")) And Code < Asc("哈") Then
                        retstr = retstr & "G"
                    ElseIf (Code >= Asc("哈")) And Code < Asc("击") Then
                        retstr = retstr & "H"
                    ElseIf (Code >= Asc("击")) And Code < Asc("喀") Then
                        retstr = retstr & "J"

                    ElseIf (Code >= Asc("喀")) And Code < Asc("垃") Then
                        retstr = retstr & "K"

                    ElseIf (Code >= Asc("垃")) And Code < Asc("妈") Then
                        retstr = retstr & "L"

                    ElseIf (Code >= Asc("妈")) And Code < Asc("拿") Then
                        retstr = retstr & "M"

                    ElseIf (Code >= Asc("拿")) And Code < Asc("哦") Then
                        retstr = retstr & "N"
                    ElseIf (Code >= Asc("哦")) And Code < Asc("啪") Then
                        retstr = retstr & "O"
                    ElseIf (Code >= Asc("啪")) And Code < Asc("期") Then
                        retstr = retstr & "P"
                    ElseIf (Code >= Asc("期")) And Code < Asc("然") Then
                        retstr = retstr & "Q"
                    ElseIf (Code >= Asc("然")) And Code < Asc("撒") Then
                        retstr = retstr & "R"
                    ElseIf (Code >= Asc("撒")) And Code < Asc("塌") Then
                        retstr = retstr & "S"
                    ElseIf (Code >= Asc("塌")) And Code < Asc("挖") Then
                        retstr = retstr & "T"
                    ElseIf (Code >= Asc("挖")) And Code < Asc("昔") Then
                        retstr = retstr & "W"
                    ElseIf (Code >= Asc("昔")) And Code < Asc("压") Then
                        retstr = retstr & "X"
                    ElseIf (Code >= Asc("压")) And Code < Asc("匝") Then
                        retstr = retstr & "Y"
                    ElseIf (Code >= Asc("匝")) And Code < 0 Then
                        retstr = retstr & "Z"
                    ElseIf (Code >= 65 And Code <= 91) Or (Code >= 97 And Code <= 123) Then
                        retstr = retstr & Mid(strParmeter, I, 1) '其他字符不变 
                    Else
                        retstr = retstr & One
                    End If
                End If
            Next
        End If
        GetPY = retstr
    End Function

    ''' <summary>
    ''' Spells a non-negative amount in Chinese financial capital numerals with 元, 角 and 分 units,
    ''' reading up to eight integer digits and two decimal places. Zero returns a single space. A
    ''' negative amount recurses on its absolute value and gets 负 in front.
    ''' </summary>
    Public Shared Function AmountToChineseUpper(ByVal n1 As Double) As String
        Dim s5, s1, s3, s4 As String
        Dim s2 As String
        Dim n2 As Integer
        Dim s6 As String
        AmountToChineseUpper = ""
        If n1 = 0 Then
            AmountToChineseUpper = " "
            Return AmountToChineseUpper
        End If
        If n1 < 0 Then
            s2 = AmountToChineseUpper(-n1)
            AmountToChineseUpper = "负" & s2
            Return AmountToChineseUpper
        End If
        ' Str puts a leading space before non-negative numbers, which Trim removes; a value below
        ' 1 gives text such as ".5", whose integer part is empty.
        s5 = Trim(Str(n1))   ' 将数字转化为字符串 
        s1 = ""   ' 小数部分内容 
        n2 = InStr(s5, ".")   ' 小数点的位置 
        If n2 Then   ' 有小数部分 
            s6 = Right(s5, Len(s5) - n2)
            If s6 <> "" Then
                s4 = Left(s6, 1)   ' 取小数点后第一位
                s6 = Right(s6, Len(s6) - 1)
                ' A zero first decimal digit adds no 角 part, but a second decimal digit always
                ' gets 分. Example: 1.05 gives "壹元伍分", and 0.5 gives only "伍角".
                If s4 <> "0" Then s1 = s1 & cch(Val(s4)) & "角"   ' 取小数第一位 
                If s6 <> "" Then   ' 小数点后第二位 
                    s4 = Left(s6, 1)
                    s1 = s1 & cch(Val(s4)) & "分"
                End If
            End If
            s6 = Left(s5, n2 - 1) ' 取整数部分 
        Else
            s6 = s5 ' 取整数部分 
        End If
        s3 = ""   ' 整数部分内容 
        ' The integer digits are taken from the right in two groups of four: units to thousands go
        ' into s3, and ten-thousands to ten-millions go into s5. A zero digit adds 零 only when the
        ' text built so far does not already start with it, so runs of zeros collapse to a single
        ' 零.
        If s6 <> "" Then   ' 个位 
            s4 = Right(s6, 1)
            s6 = Left(s6, Len(s6) - 1)
            s3 = cch(Val(s4)) & s3 '个位
        End If
        If s6 <> "" Then   ' 十位 
            s4 = Right(s6, 1)
            s6 = Left(s6, Len(s6) - 1)
            If s4 <> "0" Then s3 = cch(Val(s4)) & "拾" & s3 Else If Left(s3, 1) <> "零" Then s3 = "零" & s3

        End If
        If s6 <> "" Then   ' 百位 
            s4 = Right(s6, 1)
            s6 = Left(s6, Len(s6) - 1)
            If s4 <> "0" Then s3 = cch(Val(s4)) & "佰" & s3 Else If Left(s3, 1) <> "零" Then s3 = "零" & s3
        End If
        If s6 <> "" Then   ' 千位 
            s4 = Right(s6, 1)
            s6 = Left(s6, Len(s6) - 1)
            If s4 <> "0" Then s3 = cch(Val(s4)) & "仟" & s3 Else If Left(s3, 1) <> "零" Then s3 = "零" & s3

        End If
        s5 = ""   ' 万以上内容 
        If s6 <> "" Then   ' 万位 
            s4 = Right(s6, 1)
            s6 = Left(s6, Len(s6) - 1)
            ' The ten-thousands digit is always written, even when it is 0, so a zero there ends
            ' s5 with 零, which the trailing-零 step removes before 万 is added.
            s5 = cch(Val(s4)) & s5

        End If
        If s6 <> "" Then   ' 十万位 
            s4 = Right(s6, 1)
            s6 = Left(s6, Len(s6) - 1)
            If s4 <> "0" Then s5 = cch(Val(s4)) & "拾" & s5 Else If Left(s5, 1) <> "零" Then s5 = "零" & s5

        End If
        If s6 <> "" Then   ' 百万 
            s4 = Right(s6, 1)
            s6 = Left(s6, Len(s6) - 1)
            If s4 <> "0" Then s5 = cch(Val(s4)) & "佰" & s5 Else If Left(s5, 1) <> "零" Then s5 = "零" & s5
        End If
        If s6 <> "" Then   ' 千万 
            s4 = Right(s6, 1)
            s6 = Left(s6, Len(s6) - 1)
            If s4 <> "0" Then s5 = cch(Val(s4)) & "仟" & s5
        End If

        ' This step removes a trailing 零 left by a zero units digit. Example: 120 builds "壹佰贰拾零"
        ' and ends as "壹佰贰拾元"; 10005 gives "壹万零伍元".
        If Right(s3, 1) = "零" Then s3 = Left(s3, Len(s3) - 1)   ' 去掉个位上的零 
        If Len(s5) > 0 Then
            If (Right(s5, 1) = "零") Then
                s5 = Left(s5, Len(s5) - 1)
            End If
            s5 = s5 & "万"
        End If
        ' With no integer text, only the decimal part is returned, with no 元.
        AmountToChineseUpper = IIf(s5 & s3 = "", s1, s5 & s3 & "元" & s1)

    End Function

    ''' <summary>
    ''' Maps a single digit to its capital numeral; values outside 0 to 9 give "".
    ''' </summary>
    Private Shared Function cch(ByVal n1 As Integer) As String
        cch = ""
        Select Case n1
            Case 0
                cch = "零"
            Case 1
                cch = "壹"
            Case 2
                cch = "贰"
            Case 3
                cch = "叁"
            Case 4
                cch = "肆"
            Case 5
                cch = "伍"
            Case 6
                cch = "陆"
            Case 7
                cch = "柒"
            Case 8
                cch = "捌"
            Case 9
                cch = "玖"
        End Select
    End Function
    Public Shared Function OS_Version() As String
        '当我们想要获取系统的版本信息的时候，可以使用Systeminfo 或者Systeminformation 再或者根据System.OperatingSystem的属性的来获取，下面简单介绍一下： 
        'I、System.Environment.OSVersion.Version.Major MajorVersion 主版本 

        'II、System.Environment.OSVersion.Version.Minor MinorVersion 副本 

        'III、System.Environment.OSVersion.Version.Build BuildNumber 编译版本 

        'IV、System.Environment.OSVersion.Version.Revision RevisionNumber 修订版本 

        'V、System.Environment.OSVersion.ServicePack ServicePack 操作系统最新的补丁包 


        'VI、System.Environment.OSVersion.Platform 操作系统平台 Win32 Mobile 、Win32 NT 、Win32 S 、Win32 Windows CE 、Win32 Windows 、Unix 、Xbox 
        'VII、System.Environment.OSVersion.VersionString 操作系统的完整版本号 Microsoft Windows NT 5.1.2600 Service Pack 2 

        Dim OSVersion As String = ""
        Dim OS As OperatingSystem = System.Environment.OSVersion
        Dim Version As System.Version = OS.Version
        ' Only the Win9x and NT platform families are mapped. NT majors other than 3, 4 and 5, the
        ' 5.x minors other than 0, 1 and 2 (which give "NONE"), and all other platforms return "".
        Select Case OS.Platform
            Case System.PlatformID.Win32Windows
                Select Case Version.Minor
                    Case 0
                        OSVersion = "98"
                    Case 10
                        ' Revision is an integer, so its string is all digits; both branches give
                        ' the same label.
                        Select Case Version.Revision.ToString()
                            Case "2222A"
                                OSVersion = "98"
                            Case Else
                                OSVersion = "98"
                        End Select
                    Case 90
                        OSVersion = "Me"
                End Select
            Case System.PlatformID.Win32NT
                Select Case Version.Major
                    Case 3
                        OSVersion = "NT3"
                    Case 4
                        OSVersion = "NT4"
                    Case 5
                        If Version.Minor = 0 Then
                            OSVersion = "2000"
                        ElseIf Version.Minor = 1 Then
                            OSVersion = "XP"
                        ElseIf Version.Minor = 2 Then
                            OSVersion = "2003"
                        Else
                            OSVersion = "NONE"
                        End If
                End Select
        End Select

        OS = Nothing
        Return OSVersion

    End Function
    '添加天数，得到新日期
    Public Shared Function AddDate(ByVal sDay As String, ByVal nAdd As Double) As String
        ' CDate parses sDay using the current culture, and the result is always formatted as
        ' yyyy-MM-dd. A fractional nAdd moves the time of day, which the output then drops.
        Dim edate As DateTime = CDate(sDay)            '赋值
        AddDate = Format(edate.AddDays(nAdd), "yyyy-MM-dd")   '得到新日期
    End Function

    Public Shared Function InList(ByVal sStr As String, ByVal sSeek As String, Optional ByVal sDw As String = ",") As Boolean
        ' Elements are compared whole and ignoring case via UCase, with no trimming, so in "a, b"
        ' the element is " b" and "b" does not match it.
        Dim sTem() As String = sStr.Split(sDw)
        Dim I As String
        For Each I In sTem
            If UCase(I) = UCase(sSeek) Then
                Return True
            End If
        Next
        Return False
    End Function

    '取程序集的GUID
    '参数：程序集的Type类
    Public Shared Function GetAppGuid(ByVal oType As Type) As Guid
        Dim oGuid As Guid
        Dim oAttribute As System.Runtime.InteropServices.GuidAttribute

        ' Reads the GuidAttribute of the assembly that declares oType. If that assembly has no
        ' such attribute, indexing the empty result array throws.
        oAttribute = CType(oType.Assembly.GetCustomAttributes(GetType( _
           System.Runtime.InteropServices.GuidAttribute), _
           False)(0), System.Runtime.InteropServices.GuidAttribute)

        oGuid = New Guid(oAttribute.Value)

        Return oGuid
    End Function

    '取程序集的GUID字符串
    '参数：程序集的Type类
    Public Shared Function GetAppGuidString(ByVal oType As Type) As String
        Dim oGuid As Guid
        Dim oAttribute As System.Runtime.InteropServices.GuidAttribute

        oAttribute = CType(oType.Assembly.GetCustomAttributes(GetType( _
           System.Runtime.InteropServices.GuidAttribute), _
           False)(0), System.Runtime.InteropServices.GuidAttribute)

        oGuid = New Guid(oAttribute.Value)

        ' Guid.ToString gives the default lowercase, hyphenated 36-character form.
        Return oGuid.ToString

    End Function

    '取唯一标识符
    Public Shared Function GetUnique() As System.Guid
        ' Each call returns a newly generated random GUID.
        Return System.Guid.NewGuid
    End Function


    '取唯一标识符字符串
    Public Shared Function GetUniqueId() As String
        Return System.Guid.NewGuid.ToString
    End Function


    ''' <summary>
    ''' Pads sString up to iCd characters by adding sChar iCd minus Len times, at the front when sQh
    ''' is "Q" (the default) and at the end for any other value. Longer strings are not cut.
    ''' Example: ("7", 3, "0") gives "007". A multi-character sChar is added whole on each pass.
    ''' </summary>
    Public Shared Function BcString(ByVal sString As String, ByVal iCd As Short, _
            ByVal sChar As String, Optional ByVal sQh As String = "Q") As String
        Dim ilen As Short = Len(sString)
        Dim itemp As String = sString
        For I = ilen To iCd - 1
            If sQh = "Q" Then
                itemp = sChar & itemp
            Else
                itemp = itemp & sChar
            End If
        Next
        Return itemp
    End Function

    Public Shared Function BcStringV2(ByVal sString As String, ByVal iCd As Short, _
           ByVal sChar As String, Optional ByVal sQh As String = "Q") As String
        ' Same padding as BcString, but the current width comes from HzLenV2, so a double-width
        ' character counts as 2. Example: ("中", 4, "0") gives "00中".
        Dim ilen As Short = HzLenV2(sString)
        Dim itemp As String = sString
        For I = ilen To iCd - 1
            If sQh = "Q" Then
                itemp = sChar & itemp
            Else
                itemp = itemp & sChar
            End If
        Next
        Return itemp
    End Function

    Public Shared Function GetHanAwareLength(ByVal cname As String) As Integer
        Dim regex As System.Text.RegularExpressions.Regex
        ' Each character from U+4E00 to U+F900 is replaced by two characters before measuring, so
        ' it counts twice. Example: "ab中" gives 4.
        regex = New System.Text.RegularExpressions.Regex("[\u4e00-\uf900]")
        Return regex.Replace(cname, "aa").Length
    End Function


    Public Shared Function HzLenV2(ByVal sC As String) As Short
        Dim I As Short, iAns As Short
        Dim c As String, iAsc As Short
        iAns = 0
        For I = 1 To Len(sC)
            c = Mid(sC, I, 1)
            ' Asc works through the ANSI code page; any code above 255 or negative is counted as
            ' width 2, and every other character as 1.
            iAsc = Asc(c)
            If iAsc > 255 Or iAsc < 0 Then
                iAns = iAns + 2
            Else
                iAns = iAns + 1
            End If
        Next
        Return iAns
    End Function

    Public Shared Function AutoBh(ByVal sString As String, ByVal sBc As String, ByVal nNum As Int16) As String
        ' Prepends sBc until the length reaches nNum and never truncates. Example: ("12", "0", 5)
        ' gives "00012".
        Dim nLen As Int16 = Len(sString)
        Dim sown As String = sString
        For I = 1 To nNum - nLen
            sown = sBc & sown
        Next
        Return sown
    End Function

End Class
