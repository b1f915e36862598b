''' <summary>
''' Static file-system helpers: a recursive folder copy, checks that a file or folder exists,
''' splitting paths on '\' with the GetS helpers, and a default for DBNull values. CopyDirectory
''' calls itself for each subfolder and FileCopyV2 for each file. Mdir and Deldir report failures
''' through GetMsg.ShowMsg instead of throwing.
''' </summary>
Public Class GetFile
    '拷贝文件夹
    Public Shared Function CopyDirectory(ByVal Src As String, ByVal Dest As String, Optional ByVal bQuiet As Boolean = False) As Boolean
        Dim FsObject As String
        Dim files() As String

        ' A missing source counts as success, so the caller gets True with nothing copied.
        If Not System.IO.Directory.Exists(Src) Then Return True

        ' Dest must not be empty, or Substring throws. The separator is added so that entry names
        ' can be appended directly.
        If Dest.Substring(Dest.Length - 1, 1) <> System.IO.Path.DirectorySeparatorChar Then
            Dest &= System.IO.Path.DirectorySeparatorChar
        End If

        If Not System.IO.Directory.Exists(Dest) Then System.IO.Directory.CreateDirectory(Dest)

        files = System.IO.Directory.GetFileSystemEntries(Src)
        For Each FsObject In files
            If System.IO.Directory.Exists(FsObject) Then
                ' Each subfolder is copied into a folder of the same name under Dest, and the
                ' Boolean result of that call is not checked.
                Call CopyDirectory(FsObject, Dest & System.IO.Path.GetFileName(FsObject), True)
            Else
                If FileYes(FsObject) Then
                    Call FileCopyV2(FsObject, Dest & System.IO.Path.GetFileName(FsObject))
                End If
            End If
        Next

        Return True
    End Function
    '拷贝文件
    Public Shared Sub FileCopyV2(ByVal sO As String, ByVal sCopy As String)
        If FileYes(sO) Then
            ' A missing source is skipped without notice, but errors from FileCopy itself still
            ' reach the caller.
            FileCopy(sO, sCopy)
        End If
    End Sub

    '判断文件是否存在
    Public Shared Function FileYes(ByVal sFile As String) As Boolean
        Try
            If System.IO.File.Exists(sFile) Then
                Return True
            Else
                Return False
            End If

        Catch e As System.IO.IOException
            Return False
        End Try
    End Function
    '判断目录是否存在
    Public Shared Function DirYes(ByVal sPath As String) As Boolean
        Try
            If System.IO.Directory.Exists(sPath) Then
                Return True
            Else
                Return False
            End If

        Catch e As System.IO.IOException
            Return False
        End Try
    End Function
    '补反斜杠
    Public Shared Function MakePath(ByVal sPath As String) As String
        Dim sTmp As String
        ' Uses '\' rather than the platform separator: "C:\a" becomes "C:\a\", and an empty path
        ' stays empty.
        If sPath = "" Then Return sPath
        sTmp = Mid(sPath, Len(sPath), 1)
        If sTmp = "\" Then Return sPath
        Return sPath & "\"
    End Function

    '返回文件的后缀类型
    Public Shared Function GetFileEx(ByVal sFile As String) As String
        Dim i As Short
        Dim sTmp As String
        sTmp = ""
        i = GetS.GetAll(sFile, "\")
        If i > 0 Then
            sTmp = sTmp + GetS.Getstring(sFile, i, "\", sFile)
        Else
            sTmp = sFile
        End If
        i = GetS.GetAll(sTmp, ".")
        ' A count of 1 or less from GetAll is treated as no extension and returns an empty string.
        If i <= 1 Then
            Return ""
        Else
            Return GetS.Getstring(sTmp, i, ".", sTmp)
        End If
    End Function
    '返回文件名
    Public Shared Function GetFileName(ByVal sFile As String, Optional ByVal sEx As String = "N") As String
        Dim i As Short
        Dim sTmp As String
        i = GetS.GetAll(sFile, "\")
        If i <= 0 Then
            Return sFile
        Else
            sTmp = ""
            sTmp = sTmp + GetS.Getstring(sFile, i, "\", sFile)
            ' With sEx "N", the default, everything from the last '.' on is removed via InStrRev;
            ' any other sEx keeps the extension.
            If sEx = "N" Then
                i = GetS.GetAll(sTmp, ".")
                If i <= 1 Then
                    Return sTmp
                Else
                    Return Mid(sTmp, 1, InStrRev(sTmp, ".") - 1)
                End If
            Else
                Return sTmp
            End If
        End If
    End Function
    '返回文件路径
    Public Shared Function GetFilePath(ByVal sFile As String) As String
        Dim i, j As Short
        Dim sTmp As String
        j = GetS.GetAll(sFile, "\")
        ' A path with no '\' comes back whole; otherwise the segments before the last one are
        ' joined again, each followed by '\'.
        If j <= 0 Then Return sFile
        sTmp = ""
        For i = 1 To j - 1
            sTmp = sTmp & GetS.Getstring(sFile, i, "\", "") & "\"
        Next
        Return sTmp
    End Function
    '创建目录
    Public Shared Sub Mdir(ByVal sPath As String)
        Try
            System.IO.Directory.CreateDirectory(sPath)
        Catch e As Exception
            ' The failure is shown in a message box and swallowed, so the caller cannot tell
            ' whether the folder exists afterwards.
            GetMsg.ShowMsg(e.Message, "系统提示")
        End Try
    End Sub
    '删除目录
    Public Shared Sub Deldir(ByVal sPath As String)
        Try
            ' Without the recursive flag, Directory.Delete fails on a folder that is not empty,
            ' and that error is shown, not thrown.
            System.IO.Directory.Delete(sPath)
        Catch e As Exception
            GetMsg.ShowMsg(e.Message, "系统提示")
        End Try
    End Sub
    ''类型
    Public Enum enumObjectType
        StrType
        IntType
        DblType
    End Enum
    ''检查DBNull值
    Public Shared Function CheckDBNull(ByVal obj As Object, Optional ByVal ObjectType As enumObjectType = enumObjectType.StrType) As Object
        ' Only DBNull is replaced, by "", 0 or 0.0 according to ObjectType; any other value,
        ' Nothing included, comes back unchanged.
        If ObjectType = enumObjectType.StrType And IsDBNull(obj) Then
            obj = ""
        ElseIf ObjectType = enumObjectType.IntType And IsDBNull(obj) Then
            obj = 0
        ElseIf ObjectType = enumObjectType.DblType And IsDBNull(obj) Then
            obj = 0.0#
        End If
        CheckDBNull = obj
    End Function
End Class
