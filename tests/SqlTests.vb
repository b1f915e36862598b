Imports LanriZo.BrivoRa

Public Class SqlTests
    ''' <summary>
    ''' One row holding a decimal, an apostrophe and a DBNull covers numbers, quoting and nulls.
    ''' </summary>
    Private Shared Function MakeTable() As DataTable
        Dim oTable As New DataTable
        oTable.Columns.Add("ID", GetType(Decimal))
        oTable.Columns.Add("NAME", GetType(String))
        oTable.Columns.Add("NOTE", GetType(String))
        oTable.Rows.Add(7D, "O'Brien", DBNull.Value)
        Return oTable
    End Function

    <Fact>
    Public Sub BuildsAnInsertFromARow()
        Dim oTable As DataTable = MakeTable()
        Dim sCols As String = Sql.MakeAllIsql(oTable.Columns)
        Assert.Equal("ID,NAME,NOTE", sCols)
        ' Each column takes its tag from the type string: N is written bare, V is quoted with the
        ' apostrophe doubled, and DBNull is written as ''.
        Assert.Equal(" Insert Into T(ID,NAME,NOTE) Values (7,'O''Brien','')",
                     Sql.MakeInsert("T", "<N><V><V>", sCols, oTable.Columns, oTable.Rows(0)))
    End Sub

    <Fact>
    Public Sub BuildsAWhereFromTheKeyColumns()
        Dim oTable As DataTable = MakeTable()
        ' Decimal maps to N and String to V. MakeWhere joins the key conditions with And and gives
        ' NOWHERE for an empty key list.
        Dim sTypes As String = Sql.GetColDataType("ID,NAME", oTable.Columns)
        Assert.Equal("<N><V>", sTypes)
        Assert.Equal(" Where ID=7 And NAME='O''Brien'", Sql.MakeWhere("ID,NAME", sTypes, oTable.Rows(0)))
        Assert.Equal("NOWHERE", Sql.MakeWhere("", sTypes, oTable.Rows(0)))
    End Sub

    <Fact>
    Public Sub BuildsConditions()
        Assert.Equal(" A ='x'", Sql.GetTjWhere("A", "", "x"))
        ' An existing condition is followed by And or by the given joiner. Type N with non-numeric
        ' text throws FormatException. BH, QBH and HBH put % on both sides, after, or before the
        ' value.
        Assert.Equal("B=1 And  A >5", Sql.GetTjWhere("A", "B=1", "5", "N", ">"))
        Assert.Equal("B=1 Or  A >5", Sql.GetTjWhere("A", "B=1", "5", "N", ">", " Or "))
        Assert.Throws(Of FormatException)(Function() Sql.GetTjWhere("A", "", "x", "N", ">"))
        Assert.Equal(" A  Like '%x%'", Sql.GetTjWhere("A", "", "x", "V", "BH"))
        Assert.Equal(" A  Like 'x%'", Sql.GetTjWhere("A", "", "x", "V", "QBH"))
        Assert.Equal(" A  Like '%x'", Sql.GetTjWhere("A", "", "x", "V", "HBH"))
    End Sub

    <Fact>
    Public Sub BuildsConditionsFromAList()
        ' ALL means no condition. Comma-separated items join with Or inside parentheses, and a-b
        ' becomes a range. iCd and sChar left-pad the value, and the dashes in a date do not make
        ' a range.
        Assert.Equal("", Sql.GetFhWhere("A", "ALL"))
        Assert.Equal("A='x'", Sql.GetFhWhere("A", "x"))
        Assert.Equal("(A='x' Or (A>='1' and A<='3'))", Sql.GetFhWhere("A", "x,1-3"))
        Assert.Equal("SPNO='00012'", Sql.GetFhWhere("SPNO", "12", iCd:=5, sChar:="0"))
        Assert.Equal("(A>='1' and A<='3')", Sql.GetToTo("A", "1-3"))
        Assert.Equal("A='x'", Sql.GetToTo("A", "x"))
        Assert.Equal("RQ='2011-01-01'", Sql.GetFhWhere("RQ", "2011-01-01"))
    End Sub
End Class
