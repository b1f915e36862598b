Option Explicit On

Imports System.Data
Imports System.Data.SqlClient

Public Class Sql

    ''' <summary>
    ''' Joins column names with commas in collection order, so columns A and B give "A,B" and an
    ''' empty collection gives "". MakeInsert writes its values in the same order, so both calls
    ''' should get the same dCols.
    ''' </summary>
    Public Shared Function MakeAllIsql(ByVal dCols As DataColumnCollection) As String
        '描述:构成所有字段
        Dim strInto As String = ""
        Dim curColIdx As Int16 = 0
        Dim lastColIdx As Int16 = dCols.Count - 1
        For curColIdx = 0 To lastColIdx
            strInto += dCols(curColIdx).ColumnName & ","
        Next
        ' This removes the trailing comma left by the loop.
        If Not (strInto = "") Then
            strInto = Mid(strInto, 1, Len(strInto) - 1)
        End If

        Return strInto
    End Function

    ''' <summary>
    ''' Builds one INSERT statement from one row. sDataType holds a tag per column, in the
    ''' "&lt;N&gt;"/"&lt;V&gt;" form that GetColDataType produces, and the tag for position
    ''' curColIdx+1 picks how that column's value is written.
    ''' </summary>
    Public Shared Function MakeInsert(ByVal sTable As String, ByVal sDataType As String, ByVal sISql As String, ByVal dCols As DataColumnCollection, ByVal dRow As DataRow) As String
        '描述:插入
        '参数:表名|字段类型|字段|数据行
        '返回:Sql字符串
        Dim strInto As String = ""
        Dim strTc As String
        Try
            Dim curColIdx As Int16 = 0
            Dim lastColIdx As Int16 = dCols.Count - 1
            For curColIdx = 0 To lastColIdx
                strTc = GetS.GetPartnew(sDataType, curColIdx + 1, "<", ">", "")
                ' An "N" tag writes the number through Str, which always uses "." as the decimal
                ' point. A tag other than N, V or empty adds nothing, which leaves fewer values
                ' than names in sISql.
                If strTc = "N" Then strInto += Trim(Str(dRow.Item(dCols(curColIdx)))) & ","
                ' Text values, and columns with no tag, are quoted through QuoteSqlString, so a
                ' DBNull becomes '' (via NullToEmptyString) and apostrophes are doubled.
                If strTc = "V" Or strTc = "" Then strInto += QuoteSqlString(GetS.NullToEmptyString(dRow.Item(dCols(curColIdx)))) & ","
            Next
            If Not (strInto = "") Then
                strInto = Mid(strInto, 1, Len(strInto) - 1)
            End If

        Catch ex As Exception
            ' Any failure, such as a non-numeric value under an "N" tag, is rethrown as
            ' ApplicationException with the original as its inner exception.
            Throw New ApplicationException(ex.Message, ex)
        End Try
        ' Columns A (N) and B (V) in table T, with a row of 5 and O'K, give " Insert Into T(A,B)
        ' Values (5,'O''K')".
        Return " Insert Into " & sTable & "(" & sISql & ") Values (" & strInto & ")"
    End Function

    ''' <summary>
    ''' Returns the marker "NOWHERE", not an empty string, when no key names are given, so callers
    ''' must test for it before appending. sColType is read by position, so its k-th tag belongs to
    ''' the k-th name in sOnlyid.
    ''' </summary>
    Public Shared Function MakeWhere(ByVal sOnlyid As String, ByVal sColType As String, ByVal dRow As DataRow) As String
        '描述:修改时的条件
        '参数:
        'sOnlyid      唯一的字段,多个时用逗号分开
        'drow         数据行
        '返回:Sql字符串
        Dim xWhere As String = ""
        Dim tStr As String
        Dim colTc As String
        Dim colCount As Int16
        If sOnlyid = "" Then Return "NOWHERE"
        colCount = GetS.GetAll(sOnlyid, ",")
        If colCount <= 0 Then Return "NOWHERE"
        Try
            xWhere = ""
            Dim curColIdx As Int16 = 0
            For curColIdx = 1 To colCount
                tStr = GetS.Getstring(sOnlyid, curColIdx, ",", "")
                If tStr <> "" Then
                    colTc = GetS.GetPartnew(sColType, curColIdx, "<", ">", "")
                    ' "@" is a temporary separator between conditions, replaced below by " And ".
                    If colTc = "N" Then xWhere += tStr + "=" + Trim(Str(dRow.Item(tStr))) + "@"
                    If colTc = "V" Or colTc = "" Then
                        xWhere += tStr + "=" + QuoteSqlString(GetS.NullToEmptyString(dRow.Item(tStr))) + "@"
                    End If
                End If
            Next
            If Not (xWhere = "") Then
                xWhere = Mid(xWhere, 1, Len(xWhere) - 1)
                xWhere = Replace(xWhere, "@", " And ")
            End If
            ' Keys "ID,CODE", types "<N><V>" and a row with 3 and X give " Where ID=3 And
            ' CODE='X'". If every name is blank, the result is "", not "NOWHERE".
            If Not (xWhere = "") Then xWhere = " Where " + xWhere
            Return xWhere
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Produces the sColType string for MakeWhere. A Decimal column adds "&lt;N&gt;", a String
    ''' column adds "&lt;V&gt;" and any other type adds nothing, which shifts the tags of later
    ''' keys. An unknown column name makes Item return Nothing, and the resulting error is wrapped
    ''' below.
    ''' </summary>
    Public Shared Function GetColDataType(ByVal sOnlyid As String, ByVal dCols As DataColumnCollection) As String
        '描述:取唯一字段的数据类型
        '参数:
        'sOnlyid      唯一的字段,多个时用逗号分开
        'dCols        数据列
        '返回:类型字符串
        Dim xTypes As String = ""
        Dim tStr As String
        Dim colCount As Int16
        If sOnlyid = "" Then Return ""
        colCount = GetS.GetAll(sOnlyid, ",")
        If colCount <= 0 Then Return ""
        Try
            xTypes = ""
            Dim curColIdx As Int16 = 0
            For curColIdx = 1 To colCount
                tStr = GetS.Getstring(sOnlyid, curColIdx, ",", "")
                If tStr <> "" Then
                    If UCase(dCols.Item(tStr).DataType.ToString) = UCase("system.Decimal") Then xTypes += "<N>"
                    If UCase(dCols.Item(tStr).DataType.ToString) = UCase("system.String") Then xTypes += "<V>"
                End If
            Next
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        End Try
        Return xTypes
    End Function


    ''' <summary>
    ''' Appends one condition to sOwhere and joins it with sLj only when sOwhere is not empty. An
    ''' unknown sTj, or a LIKE form with a non-"V" type, returns sOwhere unchanged.
    ''' </summary>
    Public Shared Function GetTjWhere(ByVal sField As String, ByVal sOwhere As String, Optional ByVal sValue As String = "", Optional ByVal sType As String = "V", Optional ByVal sTj As String = "=", Optional ByVal sLj As String = " And ") As String
        '描述:生成条件
        '参数:
        'sField       拼入条件的字段名
        'sOwhere      原条件表达式
        'sValue       值
        'stype        值列型 N:数值 V:字符
        'stj          条件 =,>,>=,< or <= ...
        'sLj          条件连接 and, or,....
        '功能说明:特殊查询 条件运算因子:
        'BH/LIKE:包含该值  QBH/QLIKE:以该值开头  HBH/HLIKE:以该值结尾

        Dim xWhere As String

        Dim strLikeStr As String = "N"    '条件连接% 通配符   Y :unicode     N:ansi
        xWhere = sOwhere
        ' UCase lets "like", "bh" and similar forms match regardless of case.
        Select Case UCase(sTj)
            Case ">", "=", "<", "<>", ">=", "<="
                If xWhere <> "" Then xWhere += sLj
                ' A number is written back from its value, so only a number reaches the SQL.
                xWhere = xWhere + " " + sField + " " + sTj + If(sType = "V", QuoteSqlString(sValue), Trim(Str(Decimal.Parse(sValue, Globalization.CultureInfo.InvariantCulture))))
            Case "BH", "LIKE"
                If sType = "V" Then
                    If xWhere <> "" Then xWhere += sLj
                    If strLikeStr = "Y" Then
                        ' sValue is wrapped in "%" but not escaped, so any "%" or "_" it contains
                        ' also acts as a wildcard. For NAME and ab the result is " NAME  Like
                        ' '%ab%'".
                        xWhere = xWhere & " " & sField & "  Like N" & QuoteSqlString("%" & sValue & "%")
                    Else
                        xWhere = xWhere & " " & sField & "  Like " & QuoteSqlString("%" & sValue & "%")
                    End If
                End If
            ' This form matches values that start with sValue.
            Case "QBH", "QLIKE"
                If sType = "V" Then
                    If xWhere <> "" Then xWhere += sLj
                    If strLikeStr = "Y" Then
                        xWhere = xWhere & " " & sField & "  Like N" & QuoteSqlString("" & sValue & "%")
                    Else
                        xWhere = xWhere & " " & sField & "  Like " & QuoteSqlString("" & sValue & "%")
                    End If
                End If
            ' This form matches values that end with sValue.
            Case "HBH", "HLIKE"
                If sType = "V" Then
                    If xWhere <> "" Then xWhere += sLj
                    If strLikeStr = "Y" Then
                        xWhere = xWhere & " " & sField & "  Like N" & QuoteSqlString("%" & sValue)
                    Else
                        xWhere = xWhere & " " & sField & "  Like " & QuoteSqlString("%" & sValue)
                    End If
                End If

        End Select
        Return xWhere
    End Function
    ''' <summary>
    ''' Splits sString on sFh into items. Each item becomes either an equality or a range (through
    ''' GetToTo, when it contains sCut), and the items are joined with sLj. When iCd is non-zero,
    ''' values first go through GetS.BcString with iCd and sChar.
    ''' </summary>
    Public Shared Function GetFhWhere(ByVal sField As String, ByVal sString As String, Optional ByVal sTj As String = "=", Optional ByVal sFh As String = ",", Optional ByVal sLj As String = " Or ", Optional ByVal iCd As Int16 = 0, Optional ByVal sChar As String = "", Optional ByVal sCut As String = "-") As String
        '描述:生成条件
        '参数:
        'sField       拼入条件的字段名
        'sString      参数列表
        'sTj          条件 =,>,>= or....
        'fh           分隔符
        'sLj          条件连接
        'iCd/schar    代替部份字符
        Dim xWhere As String = ""
        Dim sTstr As String
        Dim tCount As Int16
        Dim i As Int16
        ' "ALL", "全部" or blank input returns "", which means no condition at all.
        If sString.Trim = "ALL" Or sString.Trim = "全部" Or sString.Trim = "" Then Return ""
        xWhere = ""

        tCount = GetS.GetAll(sString, sFh)
        Dim stmpS As String = "Y"
        ' A single item is returned bare, without the parentheses the multi-item path adds.
        If tCount <= 1 Then
            If iCd = 0 Then '不在截取字段
                If GetS.GetAll(sString, sCut) <= 1 Then
                    Return sField & sTj & QuoteSqlString(sString)
                Else
                    ' The range goes to GetToTo with iCd as the length. With iCd at 0 and a field
                    ' other than SPNO, both ends are used as given.
                    Return GetToTo(sField, sString, sCut, iCd)
                End If
            Else
                If UCase(sField) = "SPNO" Then
                    If stmpS = "Y" Then
                        If GetS.GetAll(sString, sCut) <= 1 Then
                            Return sField & sTj & QuoteSqlString(GetS.BcString(sString, iCd, sChar, "Q"))
                        Else
                            ' For SPNO, the range text goes through BcString twice before GetToTo
                            ' splits it.
                            Return GetToTo(sField, GetS.BcString(GetS.BcString(sString, iCd, sChar, "Q"), iCd, sChar, "Q"), sCut, iCd)
                        End If
                    Else
                        If GetS.GetAll(sString, sCut) <= 1 Then
                            Return sField & sTj & QuoteSqlString(sString)
                        Else
                            Return GetToTo(sField, sString, sCut, iCd)
                        End If
                    End If
                Else
                    If GetS.GetAll(sString, sCut) <= 1 Then
                        Return sField & sTj & QuoteSqlString(GetS.BcString(sString, iCd, sChar, "Q"))
                    Else
                        Return GetToTo(sField, GetS.BcString(sString, iCd, sChar, "Q"), sCut, iCd)
                    End If
                End If
            End If
        Else
            ' Each item is followed by sFh as a temporary separator, which is later replaced by
            ' sLj. With field NO, input "A,B-C", sCut "-" and iCd 0, the result is "(NO='A' Or
            ' (NO>='B' and NO<='C'))".
            For i = 1 To tCount
                sTstr = GetS.Getstring(sString, i, sFh, "")
                ' Empty items, as in "A,,B", are skipped.
                If sTstr <> "" Then
                    If iCd = 0 Then
                        If GetS.GetAll(sTstr, sCut) <= 1 Then
                            xWhere = xWhere & sField & sTj & QuoteSqlString(sTstr) & sFh
                        Else
                            xWhere = xWhere & GetToTo(sField, sTstr, sCut, iCd) & sFh
                        End If
                    Else
                        If UCase(sField) = "SPNO" Then
                            If stmpS = "Y" Then
                                If GetS.GetAll(sTstr, sCut) <= 1 Then
                                    xWhere = xWhere & sField & sTj & QuoteSqlString(GetS.BcString(sTstr, iCd, sChar, "Q")) & sFh
                                Else
                                    xWhere = xWhere & GetToTo(sField, GetS.BcString(sTstr, iCd, sChar, "Q"), sCut, iCd) & sFh
                                End If
                            Else
                                If GetS.GetAll(sTstr, sCut) <= 1 Then
                                    xWhere = xWhere & sField & sTj & QuoteSqlString(sTstr) & sFh
                                Else
                                    xWhere = xWhere & GetToTo(sField, sTstr, sCut, iCd) & sFh
                                End If
                            End If
                        Else
                            If GetS.GetAll(sTstr, sCut) <= 1 Then
                                xWhere = xWhere & sField & sTj & QuoteSqlString(GetS.BcString(sTstr, iCd, sChar, "Q")) & sFh
                            Else
                                xWhere = xWhere & GetToTo(sField, GetS.BcString(sTstr, iCd, sChar, "Q"), sCut, iCd) & sFh
                            End If
                        End If
                    End If
                End If
            Next
            ' This drops the final sFh before the separators are swapped for sLj.
            If Not (xWhere = "") Then
                xWhere = Mid(xWhere, 1, Len(xWhere) - 1)
                xWhere = Replace(xWhere, sFh, sLj)
                xWhere = "(" & xWhere & ")"
            End If
        End If
        Return xWhere
    End Function

    ''' <summary>
    ''' Turns "low-high" into an inclusive range. Input that does not split into exactly two parts
    ''' falls back to equality, so "1-2-3" gives NO='1-2-3'. Both ends are quoted, so the comparison
    ''' is between strings.
    ''' </summary>
    Public Shared Function GetToTo(ByVal sField As String, ByVal sString As String, Optional ByVal sCut As String = "-", Optional ByVal iLen As Int16 = 0) As String
        '描述:生成范围
        '参数:iLen为条码的长度
        Dim sValue1 As String
        Dim sValue2 As String
        Dim iCount As Int16
        Dim stmpS As String = "Y"
        iCount = GetS.GetAll(sString, sCut)
        If iCount <> 2 Then Return sField & "=" & QuoteSqlString(sString)

        sValue1 = GetS.Getstring(sString, 1, sCut, "V")
        ' For SPNO, both ends always go through BcString, even when iLen is 0. Other fields are
        ' only changed when iLen is non-zero.
        If UCase(sField) = "SPNO" Then
            If stmpS = "Y" Then sValue1 = GetS.BcString(sValue1, iLen, "0", "Q")
        Else
            If Not (iLen = 0) Then sValue1 = GetS.BcString(sValue1, iLen, "0", "Q")
        End If

        sValue2 = GetS.Getstring(sString, 2, sCut, "V")
        If UCase(sField) = "SPNO" Then
            If stmpS = "Y" Then sValue2 = GetS.BcString(sValue2, iLen, "0", "Q")
        Else
            If Not (iLen = 0) Then sValue2 = GetS.BcString(sValue2, iLen, "0", "Q")
        End If

        ' "1-9" on field NO with iLen 0 gives "(NO>='1' and NO<='9')".
        Return "(" & sField & ">=" & QuoteSqlString(sValue1) & " and " & sField & "<=" & QuoteSqlString(sValue2) & ")"
    End Function

    ''' <summary>
    ''' Every literal value in this class is built here: Nothing becomes '' and each apostrophe is
    ''' doubled, so O'K becomes 'O''K'.
    ''' </summary>
    Private Shared Function QuoteSqlString(ByVal sValue As String) As String
        If sValue Is Nothing Then sValue = ""
        Return "'" & sValue.Replace("'", "''") & "'"
    End Function

End Class
