Imports CLDBCommon
Imports CoCesCaxInterfaceLib_x64

''' <summary>
''' TransRs maps declared SQL types to DataTable column types: INTEGER to Integer, NUMERIC(10,2) to
''' Decimal, DATETIME to DateTime and TEXT to String. A SQL NULL becomes DBNull.
''' </summary>
Public Class TransDataTests
    <Fact>
    Public Sub TransRs_TypesDatesNumbersAndText()
        Using db As New TestDb()
            db.Exec("CREATE TABLE goods(id INTEGER, price NUMERIC(10,2), made DATETIME, name TEXT)")
            db.Exec("INSERT INTO goods VALUES(1, 2.5, '2024-03-05 00:00:00', 'pen'), (2, NULL, '2024-03-06 08:30:00', 'ink'), (3, 1, 'soon', 'nib')")
            Dim dt = TransData.TransRs(New ESRecordset(db.ConnectionString, "SELECT * FROM goods ORDER BY id"))
            Assert.Equal(GetType(Integer), dt.Columns("id").DataType)
            Assert.Equal(GetType(Decimal), dt.Columns("price").DataType)
            ' The decimal column carries its display format in Caption.
            Assert.Equal("0.##", dt.Columns("price").Caption)
            Assert.Equal(GetType(DateTime), dt.Columns("made").DataType)
            Assert.Equal(GetType(String), dt.Columns("name").DataType)
            Assert.Equal(2.5D, dt.Rows(0)("price"))
            Assert.Equal(#3/5/2024#, dt.Rows(0)("made"))
            Assert.Equal(#3/6/2024 8:30:00 AM#, dt.Rows(1)("made"))
            Assert.True(IsDBNull(dt.Rows(1)("price")))
            Assert.Equal("ink", dt.Rows(1)("name"))
            ' The unparseable date text 'soon' gives DBNull instead of an error.
            Assert.True(IsDBNull(dt.Rows(2)("made")))
        End Using
    End Sub

    <Fact>
    Public Sub TransRs_DateColumnIsTextOutsideListedCultures()
        ' TestDb takes a culture name. Under de-DE the date column stays String, formatted in that
        ' culture's day.month.year pattern.
        Using db As New TestDb("de-DE")
            db.Exec("CREATE TABLE d(made DATETIME)")
            db.Exec("INSERT INTO d VALUES('2024-03-05 00:00:00')")
            Dim dt = TransData.TransRs(New ESRecordset(db.ConnectionString, "SELECT * FROM d"))
            Assert.Equal(GetType(String), dt.Columns("made").DataType)
            Assert.Equal("05.03.2024 00:00:00", dt.Rows(0)("made"))
        End Using
    End Sub

    ''' <summary>
    ''' A Nothing recordset yields Nothing from both converters.
    ''' </summary>
    <Fact>
    Public Sub TransRs_NoRecordset()
        Assert.Null(TransData.TransRs(Nothing))
        Assert.Null(TransData.TransRs_Cross(New ESRtTable, Nothing))
    End Sub

    ''' <summary>
    ''' TransRs_Cross pivots each _rcId block. The HeadMark 1 field (item) labels rows, values of
    ''' the HeadMark 2 field (month) become a header row, and the HeadMark 0 field (amount) fills
    ''' one generated nonShowColName column per _cn. Tracing block A: the header row is
    ''' "A||||Jan|Feb", and item pen, with _rn 1, gets 10 for _cn 1 and 11 for _cn 2. Block B has
    ''' only one column, so its second cell is empty, and the _cn column stays empty in every output
    ''' row.
    ''' </summary>
    <Fact>
    Public Sub TransRs_Cross_BlocksAndRows()
        Using db As New TestDb()
            db.Exec("CREATE TABLE sales(_rcId TEXT, _rn INTEGER, _cn INTEGER, item TEXT, month TEXT, amount NUMERIC(10,2))")
            db.Exec("INSERT INTO sales VALUES('A',1,1,'pen','Jan',10),('A',2,1,'ink','Jan',20),('A',1,2,'pen','Feb',11),('A',2,2,'ink','Feb',21),('B',1,1,'cap','Jan',5)")
            Dim tab As New ESRtTable
            tab.Fields.Add(New ESRtField With {.Name = "item", .HeadMark = 1})
            tab.Fields.Add(New ESRtField With {.Name = "month", .HeadMark = 2})
            tab.Fields.Add(New ESRtField With {.Name = "amount", .HeadMark = 0})
            ' The input is ordered by block, then column, then row.
            Dim rs As New ESRecordset(db.ConnectionString, "SELECT * FROM sales ORDER BY _rcId, _cn, _rn")
            Dim dt = TransData.TransRs_Cross(tab, rs)
            Dim cells = dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) CStr(If(IsDBNull(v), "", v))))).ToArray()
            Assert.Equal({"_rcId", "_rn", "_cn", "item", "nonShowColName1", "nonShowColName2"},
                         dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
            Assert.Equal({"A||||Jan|Feb", "A|1||pen|10|11", "A|2||ink|20|21", "B||||Jan|", "B|1||cap|5|"}, cells)
            ' The test expects the recordset not to be left at its end after the conversion.
            Assert.False(rs.eof)
        End Using
    End Sub
End Class

''' <summary>
''' FillGrid copies column names into the headers and rows into the grid. Text(1, 2) is the second
''' row's b value, while b's header is Columns(1), so the two indexes are offset by one here.
''' </summary>
Public Class ShowDataTests
    <Fact>
    Public Sub FillGrid_ShowsTheRecordset()
        Using db As New TestDb(), grid As New Ocx11.MyGrid
            db.Exec("CREATE TABLE t(a INTEGER, b TEXT)")
            db.Exec("INSERT INTO t VALUES(1,'x'),(2,'y')")
            ShowData.FillGrid(grid, New ESRecordset(db.ConnectionString, "SELECT * FROM t"))
            Assert.Equal(2, grid.RowCount)
            Assert.Equal("y", grid.Text(1, 2))
            Assert.Equal("b", grid.Columns(1).HeaderText)
        End Using
    End Sub

    <Fact>
    Public Sub GetPageSize_FollowsTheSettings()
        Using db As New TestDb()
            ' These settings are shared global state. GetPageSize returns PageSize while MultiPage
            ' is on and 0 when it is off.
            gx.sid.MultiPage = True
            gx.sid.PageSize = 50
            Assert.Equal(50, ShowData.GetPageSize())
            gx.sid.MultiPage = False
            Assert.Equal(0, ShowData.GetPageSize())
        End Using
    End Sub
End Class

''' <summary>
''' getMe returns 1-based positions as a comma list. For the recordset, "1,3,4" means _RCID and _rn,
''' matched without regard to case, plus the exact name code; codes at position 5 is not matched.
''' </summary>
Public Class DataGridHeaderTests
    <Fact>
    Public Sub GetMe_RecordsetAndTable()
        Using db As New TestDb()
            db.Exec("CREATE TABLE t(_RCID INTEGER, name TEXT, _rn INTEGER, code TEXT, codes TEXT)")
            Dim h As New dataGridHeader
            Assert.Equal("1,3,4", h.getMe(New ESRecordset(db.ConnectionString, "SELECT * FROM t"), "code"))
            Assert.Equal(1, h.rcId)
            Assert.Equal(3, h.Rn)
            Dim tbl As New DataTable
            For Each n In {"x", "_tId", "_rcId", "_procState", "_todoUserCanDel"}
                tbl.Columns.Add(n)
            Next
            Dim h2 As New dataGridHeader
            Assert.Equal("2,3,4,5", h2.getMe(tbl, "", False))
            Assert.Equal(0, h2.tId)
            Assert.Equal("1,2,3,4,5", h2.getMe(tbl, "x"))
            Assert.Equal(2, h2.tId)
            Assert.Equal(4, h2.procState)
            Assert.Equal(5, h2.todoUserCanDel)
        End Using
    End Sub
End Class

Public Class KeyTests
    ''' <summary>
    ''' Keys take the form "N" &amp; type number &amp; "_" &amp; value. ParseKey splits at the first
    ''' underscore only, so "a_b" survives intact.
    ''' </summary>
    Private Shared Function Key(t As CESEnum_DataTvType, v As String) As String
        Return TvNodeKey.MakeKey(t, v)
    End Function

    <Fact>
    Public Sub MakeKeyAndParseKey()
        Assert.Equal("N7_a_b", TvNodeKey.MakeKey(7, "a_b"))
        Assert.Equal("N7", TvNodeKey.MakeKey(7))
        Dim id As Integer, subKey As String = Nothing
        TvNodeKey.ParseKey("N7_a_b", id, subKey)
        Assert.Equal(7, id)
        Assert.Equal("a_b", subKey)
    End Sub

    <Fact>
    Public Sub GetDataTypeImgKeyAndFtl()
        Assert.Equal("mail", DataKey.GetDataTypeImgKey(CESEnum_DataTvType.Done))
        Assert.Equal("folder", DataKey.GetDataTypeImgKey(CESEnum_DataTvType.Notice))
        ' Code 17 maps to the table image, and 0 falls back to folder.
        Assert.Equal("table", DesignKey.ftl(17))
        Assert.Equal("folder", DesignKey.ftl(0))
    End Sub

    <Fact>
    Public Sub GetDataTvKey_MonthYearAndDataFolder()
        Using db As New TestDb()
            Dim ds As New dataStateSet
            DataKey.GetDataTvKey(Key(CESEnum_DataTvType.Folder, "3:March") & "|" & Key(CESEnum_DataTvType.Folder, "2024:2024") & "|" & Key(CESEnum_DataTvType.View, "5"), CESEnum_DataTvType.Todo, ds)
            Assert.Equal(CESEnum_DataTvType.View, ds.viewType)
            Assert.Equal("5", ds.viewKey)
            Assert.Equal("<conds><cond f=""rep.filldate"" op=""&gt;="" v=""" & CStr(#3/1/2024#) & """ /><cond f=""rep.filldate"" op=""&lt;="" v=""" & CStr(#3/31/2024 11:59:59 PM#) & """ /></conds>", ds.filterCond)

            DataKey.GetDataTvKey(Key(CESEnum_DataTvType.Folder, "2024:2024") & "|" & Key(CESEnum_DataTvType.View, "5"), CESEnum_DataTvType.Done, ds)
            Assert.Equal("<conds><cond f=""wi.comDate"" op=""&gt;="" v=""" & CStr(#1/1/2024#) & """ /><cond f=""wi.comDate"" op=""&lt;="" v=""" & CStr(#12/31/2024 11:59:59 PM#) & """ /></conds>", ds.filterCond)

            ' In a DataFolder key, the field list comes before the colon and the values, separated
            ' by cstSplit, come after it. Pairing them in order gives T.a = 1 and T.b = x.
            DataKey.GetDataTvKey(Key(CESEnum_DataTvType.DataFolder, "T.a,T.b:1" & treeNodeConst.cstSplit & "x") & "|" & Key(CESEnum_DataTvType.View, "5"), CESEnum_DataTvType.DataFolder, ds)
            Assert.Equal("<conds><cond f=""T.a"" op=""="" v=""1"" /><cond f=""T.b"" op=""="" v=""x"" /></conds>", ds.filterCond)
        End Using
    End Sub

    <Fact>
    Public Sub GetDataFilterVal_SavedAndMissing()
        Using db As New TestDb()
            ' The stored XML is returned verbatim, spacing included.
            db.Exec("INSERT INTO es_filters(dfid, rtid, filter) VALUES(9, '3', '<conds><cond f=""T.a"" op=""="" v=""1""/></conds>')")
            Dim ds As New dataStateSet
            DataKey.GetDataFilterVal(Key(CESEnum_DataTvType.FilterFolder, "f:9") & "|" & Key(CESEnum_DataTvType.View, "3"), ds)
            Assert.Equal("<conds><cond f=""T.a"" op=""="" v=""1""/></conds>", ds.filterValue)
            Assert.Equal("3", ds.viewKey)
            Assert.Empty(db.Messages)
            ' An unknown id clears filterValue and records a not-found message instead of
            ' throwing.
            DataKey.GetDataFilterVal(Key(CESEnum_DataTvType.FilterFolder, "f:10") & "|" & Key(CESEnum_DataTvType.View, "3"), ds)
            Assert.Equal("", ds.filterValue)
            Assert.Contains("Filter 10 not found", db.Messages.Single())
        End Using
    End Sub

    ''' <summary>
    ''' The comma path "2024:Y,3:M" becomes nested nodes named N4_ plus the cumulative path. Node
    ''' text is the part before the colon, and the image comes from the Done type. With the flag
    ''' True, the leaf is keyed by its deepest-first key chain, takes the given image and reuses the
    ''' existing year node, so there is still one root.
    ''' </summary>
    <Fact>
    Public Sub AddFullLinkNodes_PathAndRealKeys()
        Using tree As New Ocx11.MyTree
            TvNodeKey.AddFullLinkNodes(tree, "2024:Y,3:M", CESEnum_DataTvType.Done)
            Dim leaf = tree.GetNode("N4_2024:Y,3:M")
            Assert.Equal("3", leaf.Text)
            Assert.Equal("mail", leaf.ImageKey)
            Assert.Equal("N4_2024:Y", leaf.Parent.Name)
            TvNodeKey.AddFullLinkNodes(tree, "2024:Y,3:M", CESEnum_DataTvType.Done, "", True, "", "pick")
            leaf = tree.GetNode("N4_3:M|N4_2024:Y")
            Assert.Equal("pick", leaf.ImageKey)
            Assert.Equal("N4_2024:Y", leaf.Parent.Name)
            Assert.Equal(1, tree.Nodes.Count)
        End Using
    End Sub
End Class

Public Class CaxTests
    <Fact>
    Public Sub VersionsAndHaveCax()
        Assert.False(CaxEntryWrapper.HaveCax(CESEnum_CaxDocType.Excel))
        CaxEntryWrapper.SetVer("Word", "16.0")
        Assert.Equal("16.0", CaxEntryWrapper.GetAppVer(CESEnum_CaxDocType.Word))
        Assert.True(CaxEntryWrapper.HaveCax(CESEnum_CaxDocType.Word))
        Assert.Contains("<app type=""1"" name=""Word""><ver>16.0</ver></app>", CaxEntryWrapper.GetVers())
        Assert.Equal("", CaxEntryWrapper.GetAppVer(CESEnum_CaxDocType.Excel))
    End Sub

    ''' <summary>
    ''' GetDDCax returns UTF-8 XML with one table element per data table and each field's declared
    ''' type. es_users does not appear in the output, and err stays "" on success.
    ''' </summary>
    <Fact>
    Public Sub GetDDCax_ListsTheDataTables()
        Using db As New TestDb()
            db.Exec("CREATE TABLE goods(id INTEGER, name TEXT)")
            Dim err As String = ""
            Dim dd = CaxEntryWrapper.GetDDCax(CESEnum_CaxDocType.Word, err)
            Assert.Equal("", err)
            Assert.StartsWith("<?xml version=""1.0"" encoding=""utf-8""?>", dd)
            Assert.Contains("<table name=""goods""><field name=""id"" type=""INTEGER"" /><field name=""name"" type=""TEXT"" /></table>", dd)
            Assert.DoesNotContain("es_users", dd)
        End Using
    End Sub
End Class
