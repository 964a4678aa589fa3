''' <summary>
''' Tests the data-filter dialog against a temporary database. MakeDb builds a small schema, and Run
''' opens the dialog with a callback that drives its controls once it is shown. Each test then
''' checks the returned DialogResult, the filter string passed ByRef, rows in es_filters and the
''' messages the test database records. Filters are XML, with one cond element per row and f, op and
''' v attributes for field, operator and value. MakeDb runs first in every test because it also ties
''' the settings file to that test's database file.
''' </summary>
Public Class DataFilterTests
    ''' <summary>
    ''' Registers table orders as template 12 with three described fields. qty has the alias amount,
    ''' which is why a saved condition on orders.amount comes back as orders.qty.
    ''' </summary>
    Private Shared Function MakeDb() As TestDb
        Dim db As New TestDb()
        ' The advanced-mode setting that GetDataFilterAdv reads lives in this file, next to the
        ' database, with only the extension changed.
        SettingXmlHelper.FilePath = IO.Path.ChangeExtension(db.File, ".settings.xml")
        db.Exec("CREATE TABLE orders(id INTEGER, qty INTEGER, made DATETIME, customer TEXT)")
        db.Exec("INSERT INTO es_rttables(id, rtid, name) VALUES(1, 12, 'orders')")
        ' Each field row points at template row 1 through rttid; no gives its position. The id
        ' column gets no row here.
        db.Exec("INSERT INTO es_rtfields(rttid, no, name, alias) VALUES(1,1,'qty','amount'),(1,2,'made',NULL),(1,3,'customer',NULL)")
        Return db
    End Function

    ''' <summary>
    ''' Connects with empty credentials to the shared server and loads the definitions for template
    ''' 12, which the dialog uses as its field source.
    ''' </summary>
    Private Shared Function Tables() As ESRtTables
        Dim repo As New ESRtTableRepo
        repo.Connect(gESServer, "", "")
        Return repo.GetTables(12)
    End Function

    ''' <summary>
    ''' Columns 0, 1 and 2 of this grid hold field, operator and value in every test here.
    ''' </summary>
    Private Shared Function Grid(f As Form) As DataGridView
        Return Ui.Find(Of DataGridView)(f, "grdConds")
    End Function

    ''' <summary>Opens the dialog on template 12, runs the action in it and returns the result and the filter.</summary>
    Private Shared Function Run(rtId As String, tp As CESEnum_DataTvType, ByRef filter As String, action As Action(Of frmDat_DataFilter)) As DialogResult
        ' ShowAndReturn returns only after the form closes, so the handler is registered first. If
        ' the action leaves the form open, Cancel is clicked so the test cannot hang.
        Ui.OnShown(Of frmDat_DataFilter)(Sub(f)
                                              action(f)
                                              If f.Visible Then Ui.Click(f, "btnCancel")
                                          End Sub)
        Using frm As New frmDat_DataFilter
            ' On OK the dialog replaces filter through the ByRef parameter; the second half of the
            ' first test expects Cancel to leave it untouched.
            Return frm.ShowAndReturn(rtId, tp, Tables(), filter)
        End Using
    End Function

    <Fact>
    Public Sub ApplyHandsBackTheConditionsAndCancelKeepsTheOld()
        Using db = MakeDb()
            Dim filter As String = "<conds><cond f=""orders.amount"" op=""&gt;="" v=""2"" /></conds>"
            Dim shown As String = Nothing
            Assert.Equal(DialogResult.OK, Run("12", CESEnum_DataTvType.Tmp, filter,
                Sub(f)
                    Dim g = Grid(f)
                    shown = CStr(g.Rows(0).Cells(0).Value)
                    Ui.Find(Of CheckBox)(f, "chkAdv").Checked = True
                    ' The operator cell is left Nothing, and the expected XML has op="=", so a
                    ' missing operator becomes equality.
                    g.Rows.Add("orders.customer", Nothing, "Li")
                    Ui.Click(f, "btnApp")
                End Sub))
            Assert.Equal("orders.qty", shown)
            ' The stored alias is written back as the real column, and >= is escaped as &gt;=
            ' inside the attribute.
            Assert.Equal("<conds><cond f=""orders.qty"" op=""&gt;="" v=""2"" /><cond f=""orders.customer"" op=""="" v=""Li"" /></conds>", filter)
            ' Ticking chkAdv before applying is persisted per template id "12".
            Assert.True(SettingXmlHelper.GetDataFilterAdv("12"))

            Dim before = filter
            ' Clearing every row and then cancelling must not change what the caller holds.
            Assert.Equal(DialogResult.Cancel, Run("12", CESEnum_DataTvType.Tmp, filter, Sub(f) Grid(f).Rows.Clear()))
            Assert.Equal(before, filter)
        End Using
    End Sub

    ''' <summary>
    ''' Three bad rows are applied in one dialog. Each is refused with a message and the form stays
    ''' open, so Run's fallback Cancel is the result. The messages arrive in order: an integer field
    ''' with text, a date field with text, and a row with no field.
    ''' </summary>
    <Fact>
    Public Sub ValuesThatDoNotFitTheirFieldAreRefused()
        Using db = MakeDb()
            Dim filter As String = ""
            Assert.Equal(DialogResult.Cancel, Run("12", CESEnum_DataTvType.Tmp, filter,
                Sub(f)
                    Grid(f).Rows.Add("orders.qty", "=", "many")
                    Ui.Click(f, "btnApp")
                    ' SetValues reuses row 0, so each click validates only one condition.
                    Grid(f).Rows(0).SetValues("orders.made", "=", "not a date")
                    Ui.Click(f, "btnApp")
                    Grid(f).Rows(0).SetValues(Nothing, "=", "x")
                    Ui.Click(f, "btnApp")
                End Sub))
            Assert.Equal({"字段 orders.qty 的值 many 无效", "字段 orders.made 的值 not a date 无效", "请选择条件的字段"}, db.Messages.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub SaveThenLoadThroughQueryManagement()
        Using db = MakeDb()
            Dim filter As String = ""
            Run("12/3", CESEnum_DataTvType.Todo, filter,
                Sub(f)
                    Ui.Click(f, "btnOk")
                    Grid(f).Rows.Add("orders.qty", "=", "1")
                    Ui.Click(f, "btnOk")
                    Grid(f).Rows(0).Cells(2).Value = "5"
                    Ui.Click(f, "btnOk")
                End Sub)
            ' The message ends with the error code in parentheses after the text.
            Assert.EndsWith("请设置查询条件 (" & ESEnum_Error.err_FilterNoCriteria & ")", db.Messages.Single())
            Assert.Equal(1L, db.Scalar("SELECT count(*) FROM es_filters"))
            Assert.Equal("12|" & CInt(CesEnum_FilterType.CesTodo) & "|3|orders.qty = 5", db.Scalar("SELECT rtid || '|' || tvtype || '|' || tid || '|' || filterdesc FROM es_filters"))
            Dim dfId = CInt(db.Scalar("SELECT dfid FROM es_filters"))

            Dim ds As New dataStateSet
            DataKey.GetDataFilterVal(TvNodeKey.MakeKey(CESEnum_DataTvType.FilterFolder, "f:" & dfId) & "|" & TvNodeKey.MakeKey(CESEnum_DataTvType.Todo, "12"), ds)
            Assert.Equal("<conds><cond f=""orders.qty"" op=""="" v=""5"" /></conds>", ds.filterValue)

            Dim listed As Integer = -1
            ' The management dialog lists the one filter saved for this template and type;
            ' choosing it and pressing Apply hands its XML back as filter.
            Run("12/3", CESEnum_DataTvType.Todo, filter,
                Sub(f)
                    Ui.OnShown(Of frmDat_ManageFilters)(Sub(m)
                                                             Dim lst = Ui.Find(Of ListBox)(m, "lstFilters")
                                                             listed = lst.Items.Count
                                                             lst.SelectedIndex = 0
                                                             Ui.Click(m, "cmdOk")
                                                         End Sub)
                    Ui.Click(f, "btnManage")
                    Ui.Click(f, "btnApp")
                End Sub)
            Assert.Equal(1, listed)
            Assert.Equal(ds.filterValue, filter)

            ' With tree type Done, the list is empty, so saved filters are kept apart by type.
            Run("12/3", CESEnum_DataTvType.Done, filter,
                Sub(f)
                    Ui.OnShown(Of frmDat_ManageFilters)(Sub(m)
                                                             listed = Ui.Find(Of ListBox)(m, "lstFilters").Items.Count
                                                             Ui.Click(m, "cmdCancel")
                                                         End Sub)
                    Ui.Click(f, "btnManage")
                End Sub)
            Assert.Equal(0, listed)
        End Using
    End Sub

    ''' <summary>
    ''' Saves a filter directly, then deletes it in the management dialog. Pressing OK with nothing
    ''' selected shows the select-a-query message and leaves the dialog open, so cmdCancel decides
    ''' the result.
    ''' </summary>
    <Fact>
    Public Sub QueryManagementDeletesAFilter()
        Using db = MakeDb()
            Dim saved As New CESType_DataFilter With {.RtId = "12", .TvType = CesEnum_FilterType.CesTmp, .UserId = gx.sib.Id, .DataFilter = "<conds />", .FilterDesc = "x"}
            Assert.True(CMControl.SaveFilter(saved))
            Dim loaded As New CESType_DataFilter
            Ui.OnShown(Of frmDat_ManageFilters)(Sub(m)
                                                     Ui.Find(Of ListBox)(m, "lstFilters").SelectedIndex = 0
                                                     Ui.Click(m, "cmdDelete")
                                                     Ui.Click(m, "cmdOk")
                                                     Ui.Click(m, "cmdCancel")
                                                 End Sub)
            Using frm As New frmDat_ManageFilters
                ' The third argument, 0, is the tid. loaded is passed ByRef and stays untouched on
                ' Cancel.
                Assert.Equal(DialogResult.Cancel, frm.ShowAndReturn("12", CesEnum_FilterType.CesTmp, 0, loaded))
            End Using
            Assert.Equal(0L, db.Scalar("SELECT count(*) FROM es_filters"))
            Assert.Equal("请选择一个查询", db.Messages.Single())
        End Using
    End Sub

    ''' <summary>
    ''' A filter is loaded into the data-filter dialog and then deleted in a second management
    ''' session. Saving afterwards reports its id as not found, with code -1, and does not recreate
    ''' the row.
    ''' </summary>
    <Fact>
    Public Sub SavingALoadedFilterThatWasDeletedShowsItIsGone()
        Using db = MakeDb()
            Dim saved As New CESType_DataFilter With {.RtId = "12", .TvType = CesEnum_FilterType.CesTmp, .UserId = gx.sib.Id, .DataFilter = "<conds><cond f=""orders.qty"" op=""="" v=""1"" /></conds>", .FilterDesc = "x"}
            Assert.True(CMControl.SaveFilter(saved))
            Run("12", CESEnum_DataTvType.Tmp, "",
                Sub(f)
                    Ui.OnShown(Of frmDat_ManageFilters)(Sub(m)
                                                             Ui.Find(Of ListBox)(m, "lstFilters").SelectedIndex = 0
                                                             Ui.Click(m, "cmdOk")
                                                         End Sub)
                    Ui.Click(f, "btnManage")
                    Ui.OnShown(Of frmDat_ManageFilters)(Sub(m)
                                                             Ui.Find(Of ListBox)(m, "lstFilters").SelectedIndex = 0
                                                             Ui.Click(m, "cmdDelete")
                                                             Ui.Click(m, "cmdCancel")
                                                         End Sub)
                    Ui.Click(f, "btnManage")
                    Ui.Click(f, "btnOk")
                End Sub)
            Assert.Equal(0L, db.Scalar("SELECT count(*) FROM es_filters"))
            Assert.Equal("Filter " & saved.DfId & " not found. (-1)", db.Messages.Single())
        End Using
    End Sub

    ''' <summary>
    ''' For a filter-folder node only Apply is visible; Save and management are hidden.
    ''' </summary>
    <Fact>
    Public Sub FilterFoldersHideSaveAndManagement()
        Using db = MakeDb()
            Dim visible As Boolean() = Nothing
            Run("12", CESEnum_DataTvType.FilterFolder, "", Sub(f) visible = {Ui.Find(Of Button)(f, "btnOk").Visible, Ui.Find(Of Button)(f, "btnManage").Visible, Ui.Find(Of Button)(f, "btnApp").Visible})
            Assert.Equal({False, False, True}, visible)
        End Using
    End Sub

    ''' <summary>
    ''' Saving the view assigns v.Id, which serves as the rtId. The dialog, given a query over the
    ''' view, offers all four columns of the base table, including id, which the template
    ''' registration leaves out. The condition on the view field amount shows as its expression,
    ''' orders.qty.
    ''' </summary>
    <Fact>
    Public Sub ViewFiltersUseTheViewsTables()
        Using db = MakeDb()
            Dim v As New ESDBView With {.Name = "v1", .BaseTables = "orders"}
            v.Fields.Add(New ESDBField With {.Name = "amount", .Expr = "orders.qty"})
            Dim m As New cESM
            m.Connect(gESServer, "", "")
            Assert.True(m.SaveView(v))
            Dim fields As String() = Nothing, shown As String = Nothing
            Ui.OnShown(Of frmDat_DataFilter)(Sub(f)
                                                  Dim g = Grid(f)
                                                  fields = DirectCast(g.Columns(0), DataGridViewComboBoxColumn).Items.Cast(Of String)().ToArray()
                                                  shown = CStr(g.Rows(0).Cells(0).Value)
                                                  Ui.Click(f, "btnCancel")
                                              End Sub)
            Using frm As New frmDat_DataFilter
                frm.ShowAndReturn(CStr(v.Id), CESEnum_DataTvType.View, New cESQry(v), "<conds><cond f=""amount"" op=""="" v=""1"" /></conds>")
            End Using
            Assert.Equal({"orders.id", "orders.qty", "orders.made", "orders.customer"}, fields)
            Assert.Equal("orders.qty", shown)
        End Using
    End Sub
End Class
