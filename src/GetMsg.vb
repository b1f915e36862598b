''' <summary>
''' Wraps MsgBox for the program's dialogs and builds lists of months. The ShowMsg overloads turn a
''' string or a number into text and pick an information or exclamation icon from nMode. ShowErr and
''' YesNo build on the same boxes, and the two GetRqToRq overloads list every year-month from one
''' date to another as "&lt;yyyyMM&gt;" entries.
''' </summary>
Public Class GetMsg
    ''显示错误
    Public Shared Sub ShowErr(ByVal Ex As Exception)
        ' Message, source and the full ToString text go into one box, and because nMode is 1 the
        ' information icon is shown even for errors.
        Call ShowMsg(Ex.Message & Ex.Source & vbCrLf & Ex.ToString(), "系统提示", 1)
    End Sub
    'Message Box of Yes/n,Show the text which you need to show,then return Yes or No
    Public Shared Function YesNo(ByVal sShow As String, Optional ByVal sYesNO As String = "NO", Optional ByVal sTitle As String = "系统提示") As String
        Dim YesOrNo As MsgBoxResult
        ' Only the exact text "NO" makes No the default button; the caller gets "Y" only when Yes
        ' is pressed, and "N" otherwise.
        If sYesNO = "NO" Then
            YesOrNo = MsgBox(sShow, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, sTitle)
        Else
            YesOrNo = MsgBox(sShow, MsgBoxStyle.YesNo, sTitle)
        End If
        If YesOrNo = MsgBoxResult.Yes Then
            YesNo = "Y"
        Else
            YesNo = "N"
        End If
    End Function
    'Show Msg Information or Error, The sShow should be String 
    Public Shared Sub ShowMsg(ByVal sShow As String, Optional ByVal sTitle As String = "系统提示", Optional ByVal nMode As Integer = 1)
        ' Any nMode other than 1 shows the exclamation icon.
        If nMode = 1 Then
            MsgBox(sShow, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, sTitle)
        Else
            MsgBox(sShow, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, sTitle)
        End If
    End Sub
    'Show Msg Information or Error, The sShow should be Integer
    Public Shared Sub ShowMsg(ByVal sShow As Integer, Optional ByVal sTitle As String = "系统提示", Optional ByVal nMode As Integer = 1)
        Dim sTmp As String
        ' Str puts a leading space before a number that is not negative, and Trim removes it.
        sTmp = Trim(Str(sShow))
        If nMode = 1 Then
            MsgBox(sTmp, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, sTitle)
        Else
            MsgBox(sTmp, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, sTitle)
        End If
    End Sub
    'Show Msg Information or Error, The sShow should be Long
    Public Shared Sub ShowMsg(ByVal sShow As Long, Optional ByVal sTitle As String = "系统提示", Optional ByVal nMode As Integer = 1)
        Dim sTmp As String
        sTmp = Trim(Str(sShow))
        If nMode = 1 Then
            MsgBox(sTmp, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, sTitle)
        Else
            MsgBox(sTmp, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, sTitle)
        End If
    End Sub
    'Show Msg Information or Error, The sShow should be Double
    Public Shared Sub ShowMsg(ByVal sShow As Double, Optional ByVal sTitle As String = "系统提示", Optional ByVal nMode As Integer = 1)
        Dim sTmp As String
        sTmp = Trim(Str(sShow))
        If nMode = 1 Then
            MsgBox(sTmp, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, sTitle)
        Else
            MsgBox(sTmp, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, sTitle)
        End If
    End Sub
    '日期取范围
    Public Shared Function GetRqToRq(ByVal rq1 As String, ByVal rq2 As String) As String
        Dim i As Short
        Dim sRq, sRq1 As String
        Dim sDt As New DateTime
        Dim sDt1 As New DateTime
        ' CDate parses by the current culture, so both texts must be valid dates in that form or
        ' the call throws.
        sDt = CDate(rq1)
        sDt1 = CDate(rq2)
        ' Months are padded to two digits so the yyyyMM strings compare correctly as text, for
        ' example "202309" < "202310".
        If sDt.Month < 10 Then
            sRq = sDt.Year.ToString + "0" & sDt.Month.ToString
        Else
            sRq = sDt.Year.ToString + sDt.Month.ToString
        End If
        If sDt1.Month < 10 Then
            sRq1 = sDt1.Year.ToString + "0" & sDt1.Month.ToString
        Else
            sRq1 = sDt1.Year.ToString + sDt1.Month.ToString
        End If
        i = 1
        GetRqToRq = ""
        Do While True
            ' Stops once the current month passes the end month, so an rq1 later than rq2 gives an
            ' empty string. March 2023 to May 2023 gives "<202303><202304><202305>".
            If sRq > sRq1 Then Exit Do
            GetRqToRq = GetRqToRq + "<" & sRq & ">"

            ' i stays 1, so the date moves one month at a time. AddMonths clamps the day to the
            ' month's end, as 31 Jan → 28 or 29 Feb, which does not affect the month sequence.
            sDt = sDt.AddMonths(i)
            If sDt.Month < 10 Then
                sRq = sDt.Year.ToString + "0" & sDt.Month.ToString
            Else
                sRq = sDt.Year.ToString + sDt.Month.ToString
            End If
        Loop
    End Function
    '日期取范围
    Public Shared Function GetRqToRq(ByVal rq1 As DateTime, ByVal rq2 As DateTime) As String
        Dim i As Short
        Dim sRq, sRq1 As String
        Dim sDt As New DateTime
        Dim sDt1 As New DateTime
        ' Same loop as the String overload, but it takes the dates directly without parsing.
        sDt = rq1
        sDt1 = rq2
        If sDt.Month < 10 Then
            sRq = sDt.Year.ToString + "0" & sDt.Month.ToString
        Else
            sRq = sDt.Year.ToString + sDt.Month.ToString
        End If
        If sDt1.Month < 10 Then
            sRq1 = sDt1.Year.ToString + "0" & sDt1.Month.ToString
        Else
            sRq1 = sDt1.Year.ToString + sDt1.Month.ToString
        End If
        i = 1
        GetRqToRq = ""
        Do While True
            If sRq > sRq1 Then Exit Do
            GetRqToRq = GetRqToRq + "<" & sRq & ">"

            sDt = sDt.AddMonths(i)
            If sDt.Month < 10 Then
                sRq = sDt.Year.ToString + "0" & sDt.Month.ToString
            Else
                sRq = sDt.Year.ToString + sDt.Month.ToString
            End If
        Loop
    End Function
End Class
