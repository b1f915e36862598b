Imports System.Data.SqlClient

Public Class BarCode
    '---将条码呈自动码-------------------------------------
    Public Shared Function getautotm(ByVal ctm As String) As String
        ' The check digit is computed from the trimmed code but appended to ctm as it was passed,
        ' so "12" becomes "123".
        getautotm = ctm + getid(ctm)
    End Function
    '---求条码尾数---------------------------------------
    Public Shared Function getid(ByVal slabel As String) As String
        Dim m, n, t As Long
        Dim st As Long = 0
        Dim strLabel As String
        strLabel = Trim(slabel)
        st = Len(strLabel)
        ' An odd length gets a leading "0" so the rightmost character always lands on an even
        ' position and carries weight 3.
        If Int(st / 2) <> st / 2 Then
            strLabel = "0" & strLabel
            st = st + 1
        End If
        For n = 1 To Len(strLabel) Step 1
            If Int(n / 2) = n / 2 Then
                m = m + Asc(Mid(strLabel, n, 1)) - 48
            Else
                t = t + Asc(Mid(strLabel, n, 1)) - 48
            End If
        Next
        Dim dSj As Long = m * 3 + t
        Dim strid As String = dSj Mod 10
        '校验位
        If strid = 0 Then
            strid = "0"
        Else
            ' For "12": t=1 and m=2, so the sum is 2*3+1=7 and the digit is 10-7=3. A sum that
            ' ends in 0 gives "0". Str adds a leading space, which the final Trim removes.
            strid = Str(10 - strid)
        End If
        getid = Trim(strid)
    End Function
End Class
