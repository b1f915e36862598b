''' <summary>
''' Turns a text into a key made of the digits '1'-'9' and the letters 'A'-'Z', and turns the key
''' back, under a second text used as a seed. EncodeCdKey writes each character as its decimal code
''' and adds a check letter taken from the sum of the codes. It then replaces every digit by
''' stepping GetLetV2 through a 35-symbol cycle from a start point set by that letter. ReCdkeyV2
''' reverses each step with ReGetLetV2 and parses the codes back into text. GetSeekV2 turns the seed
''' into a step offset, so both sides must get the same seed.
''' </summary>
Public Class CdKeyCodec
    ''取密串
    Public Shared Function EncodeCdKey(ByVal sStr As String, ByVal oS As String) As String
        ' Printable characters become their decimal codes, so "AB" gives "6566" with k = 65 + 66 =
        ' 131, while characters with codes 0 to 30 are kept as they are.
        Dim i, iLen, k, j, iOS As Long
        Dim s, s1, sKey, sLast As String
        s = ""
        k = 0
        iOS = GetSeekV2(oS)
        For i = 1 To Len(sStr)
            s1 = Mid(sStr, i, 1)
            If Asc(s1) > 30 Or Asc(s1) < 0 Then
                k = k + Asc(s1)
                s = s + Trim(CStr(Asc(s1)))
            Else
                s = s + s1
            End If
        Next
        ' 131 Mod 26 = 1, so the check letter is 'B' and sKey is "6566B", and its code 66 then
        ' drives every step below.
        k = k Mod 26
        sKey = s + Chr(Asc("A") + k)
        sLast = Mid(sKey, Len(sKey), 1)
        k = Asc(sLast)
        iLen = Len(sKey)
        s = ""
        ' The last character is left out of the loop and appended unchanged, because the decoder
        ' reads it back to rebuild the same k.
        For i = 1 To (iLen - 1)
            s1 = Mid(sKey, i, 1)
            If s1 > Chr(30) Then
                If s1 = "-" Then
                    s1 = "-"
                Else
                    ' Mod binds tighter than minus and keeps the sign: with k = 66 and iLen = 5, i
                    ' = 1 gives (0 * 5 - 1) Mod 26 = -1 (odd, steps down) and i = 2 gives -2
                    ' (even, steps up).
                    j = ((k Mod i) * iLen - i Mod 3) Mod 26
                    If j = 0 Then j = i
                    s1 = GetLetV2(k - 65, iOS + Val(s1), j)
                End If
            End If
            s = s + s1
        Next
        EncodeCdKey = s & sLast
    End Function
    ''' <summary>
    ''' Starts at 'A' plus |iNum| and moves iChar + 1 places, up when Io is even and down when it is
    ''' odd, through the cycle '1'-'9', 'A'-'Z': '0' and codes 58-64 are skipped, and 'Z' wraps to
    ''' '1'. Example: iNum 0, iChar 2 and an even Io move A→B→C→D and return "D".
    ''' </summary>
    Public Shared Function GetLetV2(ByVal iNum As Long, ByVal iChar As Long, ByVal Io As Long) As String
        Dim s, sFlag As String
        Dim i, iTmp, [iS] As Long
        s = ""
        [iS] = 65 + IIf(iNum < 0, -iNum, iNum)
        iTmp = [iS]
        If Io Mod 2 = 0 Then
            sFlag = "Y"
            i = -1
            While sFlag = "Y"
                i = i + 1
                If i = iChar Then sFlag = "N"
                iTmp = iTmp + 1
                If iTmp > 90 Then
                    iTmp = 49
                    [iS] = 49
                ElseIf iTmp > 57 And iTmp < 65 Then
                    iTmp = 65
                    [iS] = 65
                End If
                s = Chr(iTmp)
            End While
        Else
            sFlag = "Y"
            i = -1
            While sFlag = "Y"
                i = i + 1
                If i = iChar Then sFlag = "N"
                iTmp = iTmp - 1
                If iTmp < 49 Then
                    iTmp = 90
                    [iS] = 90
                ElseIf iTmp > 57 And iTmp < 65 Then
                    iTmp = 57
                    [iS] = 57
                End If
                s = Chr(iTmp)
            End While
        End If
        GetLetV2 = s
    End Function
    ''密串还原
    Public Shared Function ReGetLetV2(ByVal iNum As Long, ByVal sChar As String, ByVal Io As Long, ByVal Okey As Long) As String
        Dim s, sFlag As String
        Dim i, iTmp, [iS], iSt, Ox As Long
        s = ""
        [iS] = 65 + IIf(iNum < 0, -iNum, iNum)
        iTmp = [iS]
        iSt = 1
        If Io Mod 2 = 0 Then
            sFlag = "Y"
            i = -1
            While sFlag = "Y"
                i = i + 1
                iTmp = iTmp + 1
                If i = Okey Then Ox = i
                If iTmp > 90 Then
                    iTmp = 49
                    [iS] = 49
                    iSt = iSt + 1
                ElseIf iTmp > 57 And iTmp < 65 Then
                    iTmp = 65
                    [iS] = 65
                    iSt = iSt + 1
                End If
                s = Chr(iTmp)
                If s = sChar Then
                    ' Walks the same cycle as GetLetV2 and stops at the first step i at or past
                    ' Okey that lands on sChar; the 35 symbols are all distinct and a digit adds
                    ' only 0-9, so i - Okey is the encoded digit.
                    If i >= Okey Then
                        sFlag = "N"
                    End If
                End If
                ' Cap for a character that never appears in the cycle, such as '0' or a lower-case
                ' letter; the result is then a large number.
                If i > 100000 Then
                    sFlag = "N"
                End If
            End While
        Else
            sFlag = "Y"
            i = -1
            While sFlag = "Y"
                i = i + 1
                If i = Okey Then Ox = i
                iTmp = iTmp - 1
                If iTmp < 49 Then
                    iTmp = 90
                    [iS] = 90
                ElseIf iTmp > 57 And iTmp < 65 Then
                    iTmp = 57
                    [iS] = 57
                End If
                s = Chr(iTmp)
                If s = sChar Then
                    If i >= Okey Then
                        sFlag = "N"
                    End If
                End If
                If i > 100000 Then
                    sFlag = "N"
                End If
            End While
        End If
        ReGetLetV2 = Trim(Str(i - Okey))
    End Function
    ''密串反算
    Public Shared Function ReCdkeyV2(ByVal sStr As String, ByVal oS As String) As String
        Dim i, iLen, k, j, iOS, iTmp, iAsc As Long
        Dim s, s1, sTmp, sChar As String
        s = ""
        iOS = GetSeekV2(oS)
        ' The last character is the check letter, which EncodeCdKey left unencoded, and its code
        ' gives the start point and j for every other character.
        sChar = Mid(sStr, Len(sStr), 1)
        iAsc = Asc(sChar)
        iLen = Len(sStr)
        For i = 1 To (iLen - 1)
            s1 = Mid(sStr, i, 1)
            If s1 > Chr(30) Then
                If s1 = "-" Then
                    s1 = "-"
                Else
                    ' The encoded text is as long as sKey was, so this gives the same j as the
                    ' encoder did.
                    j = ((iAsc Mod i) * iLen - i Mod 3) Mod 26
                    If j = 0 Then j = i
                    s1 = ReGetLetV2(iAsc - 65, s1, j, iOS)
                End If
            End If
            s = s + s1
        Next

        sTmp = ""
        sChar = ""
        i = 1
        iLen = Len(s)
        j = 0
        Do While i <= iLen
            s1 = Mid(s, i, 1)
            ' Characters below Chr(30) are copied straight through, one at a time.
            If s1 < Chr(30) Then
                sTmp = sTmp & s1
                i = i + 1
            Else
                s1 = Mid(s, i, 2)
                ' A two-digit prefix above 30 is a code from 31 to 99 ("65" → 'A'); a prefix from
                ' 1 to 30 starts a three-digit code from 100 to 255; a prefix with Val 0 or less,
                ' as from a leading '-', takes six characters.
                If Val(s1) <= 30 Then
                    If Val(s1) > 0 Then
                        s1 = Mid(s, i, 3)
                        sTmp = sTmp & Chr(Val(s1))
                        i = i + 3
                    Else
                        s1 = Mid(s, i, 6)
                        sTmp = sTmp & Chr(Val(s1))
                        i = i + 6
                    End If
                Else
                    s1 = Mid(s, i, 2)
                    sTmp = sTmp & Chr(Val(s1))
                    i = i + 2
                End If
            End If
        Loop

        ReCdkeyV2 = sTmp
    End Function
    ''' <summary>
    ''' Each character adds its digit value (0 if it is not a digit), its code, the length and its
    ''' position: "12" gives (1+49+2+1) + (2+50+2+2) = 109. Mod 400 keeps the offset in 0-399, and
    ''' an empty seed gives 0.
    ''' </summary>
    Public Shared Function GetSeekV2(ByVal oS As String) As Long
        Dim i, j, k As Integer
        Dim iTmp As Long
        Dim s As String
        iTmp = 0
        j = Len(oS)
        For k = 1 To j
            s = Mid(oS, k, 1)
            iTmp = iTmp + Val(s) + Asc(s) + j + k
        Next
        If iTmp < 0 Then iTmp = -iTmp
        iTmp = iTmp Mod 400
        GetSeekV2 = iTmp
    End Function

End Class
