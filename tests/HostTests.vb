Imports System.IO
Imports System.Web
Imports System.Web.Hosting
Imports System.Windows.Forms
Imports LanriZo.BrivoRa

Public Class MessageBoxTests
    ' Runs the call and answers each message box that it opens with the result; gives the boxes' titles.
    Private Shared Function Answer(ByVal oResult As DialogResult, ByVal oCall As Action) As String
        Dim sTitles As String = ""
        ' A Forms timer ticks through the message loop that a modal message box runs, so it fires
        ' while the call is blocked in the box.
        Dim oTimer As New Timer With {.Interval = 200}
        AddHandler oTimer.Tick, Sub()
                                    ' The open forms are copied first because setting DialogResult
                                    ' closes a box while the loop runs; forms of other types are
                                    ' left alone.
                                    For Each oForm As Form In Application.OpenForms.Cast(Of Form).ToList
                                        If oForm.GetType.Name = "MessageBoxForm" Then
                                            sTitles &= "<" & oForm.Text & ">"
                                            oForm.DialogResult = oResult
                                        End If
                                    Next
                                End Sub
        oTimer.Start()
        Try
            oCall()
        Finally
            ' Disposing stops the timer, so it cannot answer boxes opened by later tests.
            oTimer.Dispose()
        End Try
        Return sTitles
    End Function

    <Fact>
    Public Sub YesNoGivesTheChosenButton()
        Dim sAnswer As String = ""
        ' The third argument is the box title; YesNo gives Y or N for the button pressed.
        Assert.Equal("<问题>", Answer(DialogResult.Yes, Sub() sAnswer = GetMsg.YesNo("继续？", "NO", "问题")))
        Assert.Equal("Y", sAnswer)
        Answer(DialogResult.No, Sub() sAnswer = GetMsg.YesNo("继续？", "YES"))
        Assert.Equal("N", sAnswer)
    End Sub

    <Fact>
    Public Sub ShowMsgAndShowErrReturnOnceClosed()
        ' Each call returns only once its box is closed, so the titles come in call order; ShowErr
        ' uses the title 系统提示.
        Assert.Equal("<A><B><C><D><系统提示>", Answer(DialogResult.OK, Sub()
                                                                        GetMsg.ShowMsg("文字", "A")
                                                                        GetMsg.ShowMsg(1I, "B", 2)
                                                                        GetMsg.ShowMsg(2L, "C")
                                                                        GetMsg.ShowMsg(0.5, "D")
                                                                        GetMsg.ShowErr(New InvalidOperationException("错误"))
                                                                    End Sub))
    End Sub

    <Fact>
    Public Sub MdirShowsWhyItFailed()
        Dim sFile As String = Path.GetTempFileName
        ' A folder under a plain file cannot be made, and Mdir shows an error box instead of
        ' throwing.
        Assert.Equal("<系统提示>", Answer(DialogResult.OK, Sub() GetFile.Mdir(Path.Combine(sFile, "sub"))))
        File.Delete(sFile)
    End Sub
End Class

' A page whose code asks for its paths.
Public Class PathPage
    Inherits System.Web.UI.Page

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Response.Write(GetS.MeBinPath(Me) & "|" & GetS.MeBinPath(Me, "公服") & "|" & GetS.MeAllPath(Me))
    End Sub
End Class

''' <summary>
''' Deriving from MarshalByRefObject lets CreateApplicationHost hand back a proxy into the hosted
''' AppDomain.
''' </summary>
Public Class PageHost
    Inherits MarshalByRefObject

    Public Function Serve(ByVal sPage As String) As String
        Dim oWriter As New StringWriter
        HttpRuntime.ProcessRequest(New SimpleWorkerRequest(sPage, "", oWriter))
        Return oWriter.ToString
    End Function
End Class

Public Class PagePathTests
    <Fact>
    Public Sub APageGetsItsPaths()
        Dim sDir As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString)
        Directory.CreateDirectory(Path.Combine(sDir, "bin"))
        ' Both assemblies go into the site's bin folder so the hosted AppDomain can load PathPage
        ' and GetS.
        For Each oType As Type In {GetType(PageHost), GetType(GetS)}
            File.Copy(oType.Assembly.Location, Path.Combine(sDir, "bin", Path.GetFileName(oType.Assembly.Location)))
        Next
        File.WriteAllText(Path.Combine(sDir, "Default.aspx"), "<%@ Page Language=""C#"" Inherits=""LanriZo.BrivoRa.Tests.PathPage"" %>")
        Dim oHost As PageHost = ApplicationHost.CreateApplicationHost(GetType(PageHost), "/app", sDir)
        Dim sPaths As String() = oHost.Serve("Default.aspx").Split("|"c)
        ' In a page, MeBinPath gives the application's virtual path, or empty when the second
        ' argument is given, and MeAllPath gives the physical folder with forward slashes.
        Assert.Equal("/app", sPaths(0))
        Assert.Equal("", sPaths(1))
        Assert.Equal(sDir.Replace("\", "/"), sPaths(2))
        Directory.Delete(sDir, True)
    End Sub
End Class
