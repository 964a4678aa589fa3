''' <summary>
''' Drives the view designer dialog end to end against a fresh database per test and checks what the
''' view repository stores. Each test builds its database with MakeDb, then passes Design an action
''' that runs inside the designer's modal loop. Helpers such as PickTables, NextExp and PickFields
''' arm a handler for a child dialog with Ui.OnShown before the click that opens it, because that
''' click blocks until the child closes. After the designer returns, the stored view is read back
''' through Repo, either field by field or as a whole through Stored, to prove that a reopen and OK
''' change nothing. Messages collected by TestDb tell which checks refused a save.
''' </summary>
Public Class ViewDesignTests
    Private Shared Function MakeDb() As TestDb
        Dim db As New TestDb()
        db.Exec("CREATE TABLE orders(id INTEGER PRIMARY KEY, customer TEXT, qty INTEGER, price NUMERIC(10,2))")
        db.Exec("CREATE TABLE customers(id INTEGER PRIMARY KEY, customer TEXT, city TEXT)")
        ' refunds shares customer and qty with orders but has no price, which the compound-view
        ' tests rely on for an empty cell.
        db.Exec("CREATE TABLE refunds(id INTEGER PRIMARY KEY, customer TEXT, qty INTEGER, reason TEXT)")
        db.Exec("INSERT INTO refunds(customer, qty, reason) VALUES('Li', 1, 'broken')")
        ' Two users give the access grid two rows, listed by name with wang before zhang, as
        ' SimpleViewSavedAndReopenedThroughTheStart asserts.
        db.Exec("INSERT INTO es_users(name) VALUES('zhang'), ('wang')")
        ' On for every test unless changed after MakeDb; DirectSqlIsOfferedOnlyWhenTheSettingIsOn
        ' turns it off and then sees two modes, while other tests select index 2.
        gESConf.DirectSql = True
        Return db
    End Function

    ''' <summary>
    ''' A new repository per call, connected to the shared gESServer, so every read goes to the
    ''' database as it stands at that moment.
    ''' </summary>
    Private Shared Function Repo() As ESDBViewRepo
        Dim r As New ESDBViewRepo
        r.Connect(gESServer, "", "")
        Return r
    End Function

    ''' <summary>Opens the designer on the view (0: a new one), runs the action in it and closes it if the action left it open.</summary>
    Private Shared Function Design(ByRef id As Integer, action As Action(Of Form)) As DialogResult
        ' Armed before ShowAndReturn because that call only returns once the dialog closes; if the
        ' action's OK was refused and the dialog is still visible, Cancel closes it so the test
        ' can go on.
        Ui.OnShown(Of frmDgn_View)(Sub(f)
                                       action(f)
                                       If f.Visible Then Ui.Click(f, "cmdCancel")
                                   End Sub)
        Dim name As String = ""
        Using frm As New frmDgn_View
            ' id goes in ByRef: 0 opens a new view, and after a save the tests read the new id
            ' from the same variable; for an existing view the class passed in is taken from the
            ' stored record.
            Return frm.ShowAndReturn(id, name, True, If(id = 0, 0, Repo().GetOne(id).ClassId))
        End Using
    End Function

    Private Shared Sub Tick(lst As CheckedListBox, ParamArray names() As String)
        For i As Integer = 0 To lst.Items.Count - 1
            ' Sets every item, so names not given are unchecked: with {} every table is unticked,
            ' and with {"orders"} only orders stays ticked.
            lst.SetItemChecked(i, names.Contains(CStr(lst.Items(i))))
        Next
    End Sub

    ''' <summary>The table picker through the given button: ticks the tables, adds the joins ({left, op, right}...).</summary>
    Private Shared Sub PickTables(f As Form, button As String, tables() As String, ParamArray joins() As String)
        Ui.OnShown(Of frmDgn_SelectTable)(Sub(t)
                                              Tick(Ui.Find(Of CheckedListBox)(t, "lstTables"), tables)
                                              ' Joins come in triples of left, operator and right,
                                              ' so their count must be a multiple of three; one
                                              ' triple adds one join, and none adds no join.
                                              For j As Integer = 0 To joins.Length - 1 Step 3
                                                  Ui.SetText(t, "cboLeft", joins(j))
                                                  Ui.SetText(t, "cboOp", joins(j + 1))
                                                  Ui.SetText(t, "cboRight", joins(j + 2))
                                                  Ui.Click(t, "cmdAddJoin")
                                              Next
                                              Ui.Click(t, "cmdOk")
                                          End Sub)
        ' The click opens the picker and blocks until the handler armed above presses OK.
        Ui.Click(f, button)
    End Sub

    ''' <summary>Types the expression into the next expression editor and presses OK.</summary>
    Private Shared Sub NextExp(expr As String)
        ' Only arms the handler; the caller must then open the editor, by cmdFilter or a grid
        ' popup, and the next editor opened receives the expression.
        Ui.OnShown(Of frmDgn_Exp)(Sub(e)
                                      Ui.SetText(e, "txtExp", expr)
                                      Ui.Click(e, "cmdOk")
                                      ' Cancel runs only if OK left the editor open, so a refused
                                      ' expression does not hold the test.
                                      If e.Visible Then Ui.Click(e, "cmdCancel")
                                  End Sub)
    End Sub

    Private Shared Sub PickFields(f As Form, ParamArray fields() As String)
        Ui.OnShown(Of frmDgn_SelectViewFlds)(Sub(s)
                                                 Dim lst = Ui.Find(Of ListBox)(s, "lstAvail")
                                                 For Each x In fields
                                                     ' Items are selected by their text, so each argument
                                                     ' must match an entry such as orders.qty exactly.
                                                     lst.SelectedItems.Add(x)
                                                 Next
                                                 Ui.Click(s, "cmdAdd")
                                                 Ui.Click(s, "cmdOk")
                                             End Sub)
        Ui.Click(f, "cmdFlds")
    End Sub

    Private Shared Sub SetMode(f As Form, mode As Integer)
        ' Index 1 gives the compound (union) definition and 2 the direct SQL one, whose stored
        ' DefineType is 2 as DirectSqlViewSavedAndReopened checks.
        Ui.Find(Of ComboBox)(f, "cboDirectSql").SelectedIndex = mode
    End Sub

    Private Shared Function Grid(f As Form, name As String) As Ocx11.MyGrid
        Return Ui.Find(Of Ocx11.MyGrid)(f, name)
    End Function

    Private Shared Function Rows(g As Ocx11.MyGrid) As String()
        ' Skips column 0 and drops the last column, or the last two when multi-select is on: with
        ' five columns and multi-select, n is 3, so columns 1 to 3 are read.
        Dim n = g.ColumnCount - If(g.ChkMultiSelect, 2, 1)
        ' Each row becomes its cells joined by |, so an empty cell shows as nothing between bars,
        ' as in price||price.
        Return Enumerable.Range(0, g.RowCount).Select(Function(r) String.Join("|", Enumerable.Range(1, n).Select(Function(c) g.get_Text(r, c)))).ToArray()
    End Function

    ''' <summary>The stored definition of a view, to compare a save with the next.</summary>
    Private Shared Function Stored(id As Integer) As String
        Dim v = Repo().GetOne(id)
        ' Fields are joined by ; with the union tables last, which is why
        ' CompoundViewSavedAndReopened takes the last piece and DirectSqlViewSavedAndReopened the
        ' first seven.
        Return String.Join(";", v.Name, CInt(v.DefineType), v.BaseTables, v.Filter, v.JoinCond, v.Description, v.SelectStmt, v.ClassId, v.AuthDesigners, v.UseIsNull, v.IsDistinct,
                           String.Join(",", v.Fields.Select(Function(x) x.Name & "=" & x.Expr & ":" & CInt(x.BaseType))),
                           String.Join(",", v.UnionDefine.Tables.Select(Function(t) t.Name & "[" & t.Filter & "]" & String.Join("/", t.Flds.Select(Function(x) x.Alias & "=" & x.Exp & ":" & CInt(x.BaseType))))))
    End Function

    <Fact>
    Public Sub SimpleViewSavedAndReopenedThroughTheStart()
        Using db = MakeDb()
            Dim id As Integer = 0
            Dim ret = Design(id, Sub(f)
                                     ' The spaces around the name are gone in the stored name
                                     ' sales.
                                     Ui.SetText(f, "txtName", " sales ")
                                     PickTables(f, "cmdSelTable", {"customers", "orders"}, "orders.customer", "=", "customers.customer")
                                     ' Arms the expression editor that cmdFilter opens two lines
                                     ' below.
                                     NextExp("orders.qty > 1")
                                     Ui.Click(f, "cmdFilter")
                                     PickFields(f, "orders.id", "orders.qty", "customers.id", "customers.city")
                                     Ui.PickNewClass(f, "btnSelectClass", "Sales")
                                     Dim acl = Grid(f, "grdAcl")
                                     ' Each access row reads name and user id, in name order.
                                     Assert.Equal({"wang|" & db.Scalar("SELECT id FROM es_users WHERE name='wang'"), "zhang|" & db.Scalar("SELECT id FROM es_users WHERE name='zhang'")}, Rows(acl))
                                     ' Ticks zhang, whose id then follows the current user's id in
                                     ' AuthDesigners.
                                     acl.set_Checked(1, True)
                                     Ui.Click(f, "cmdOK")
                                 End Sub)
            Assert.Equal(DialogResult.OK, ret)
            Assert.Empty(db.Messages)
            Dim v = Repo().GetOne(id)
            Assert.Equal("sales", v.Name)
            Assert.Equal("customers,orders", v.BaseTables)
            Assert.Equal("<joins><join left=""orders.customer"" op=""="" right=""customers.customer"" /></joins>", v.JoinCond)
            Assert.Equal("orders.qty > 1", v.Filter)
            ' Both tables have id: the customers field keeps the name id and the orders one is
            ' stored as orders_id, and the customers fields come first.
            Assert.Equal({"id=customers.id", "city=customers.city", "orders_id=orders.id", "qty=orders.qty"}, v.Fields.Select(Function(x) x.Name & "=" & x.Expr).ToArray())
            ' Fields(3) is qty, an INTEGER column, stored with base type Number.
            Assert.Equal(CESEnum_BaseType.Number, v.Fields(3).BaseType)
            Assert.Equal("Sales", db.Scalar("SELECT name FROM es_classes WHERE id=@p0", v.ClassId))
            Assert.Equal(gESServer.loginInfo.userId & "," & db.Scalar("SELECT id FROM es_users WHERE name='zhang'"), v.AuthDesigners)
            Assert.Contains("<customers,orders>", v.Description)
            Assert.Contains("<orders.customer=customers.customer>", v.Description)
            ' Snapshot to compare with the record after the reopen below.
            Dim before = Stored(id)

            ' Reopened through the start: the same definition shows, and OK stores it unchanged.
            Dim shown As String = Nothing, cls As String = Nothing, ticked As Boolean
            ' Armed before Program.Main, which is expected to show the designer for the id given
            ' on its argument list and wait for it to close.
            Ui.OnShown(Of frmDgn_View)(Sub(f)
                                           shown = Ui.Find(Of RichTextBox)(f, "txtDesc").Text
                                           cls = Ui.Find(Of Control)(f, "txtClass").Text
                                           ticked = Grid(f, "grdAcl").get_Checked(1)
                                           Ui.Click(f, "cmdOK")
                                       End Sub)
            Dim out As New IO.StringWriter
            Dim stdout = Console.Out
            ' Main's console output is captured to check its result line, and the real writer is
            ' restored even if Main throws.
            Console.SetOut(out)
            Try
                Assert.Equal(0, ObtaTor.Program.Main({"view", CStr(id)}))
            Finally
                Console.SetOut(stdout)
            End Try
            ' Main writes OK, the id and the view name, besides returning 0.
            Assert.Equal("OK " & id & " sales", out.ToString().Trim())
            Assert.Equal(v.Description, shown)
            Assert.Equal("Sales", cls)
            ' The access tick on zhang survives the round trip.
            Assert.True(ticked)
            Assert.Equal(before, Stored(id))
            Assert.Empty(db.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub RemovingATableCutsItsFilterTermsAndFields()
        Using db = MakeDb()
            Dim id As Integer = 0
            Dim desc As String = Nothing
            Design(id, Sub(f)
                           Ui.SetText(f, "txtName", "cut")
                           PickTables(f, "cmdSelTable", {"customers", "orders"}, "orders.customer", "=", "customers.customer")
                           ' Three terms, one of them on customers.
                           NextExp("orders.qty > 1 AND customers.city = 'Beijing' OR orders.price < 5")
                           Ui.Click(f, "cmdFilter")
                           PickFields(f, "orders.qty", "customers.city")
                           ' Only orders stays ticked, which drops customers from the view.
                           PickTables(f, "cmdSelTable", {"orders"})
                           desc = Ui.Find(Of RichTextBox)(f, "txtDesc").Text
                           Ui.Click(f, "cmdOK")
                       End Sub)
            Dim v = Repo().GetOne(id)
            Assert.Equal("orders", v.BaseTables)
            ' The customers.city term is cut together with its AND, leaving orders.qty > 1 OR
            ' orders.price < 5.
            Assert.Equal("orders.qty > 1 OR orders.price < 5", v.Filter)
            ' With one table left, the join is emptied.
            Assert.Equal("", v.JoinCond)
            ' customers.city went with its table, so only qty remains.
            Assert.Equal({"qty"}, v.Fields.Select(Function(x) x.Name).ToArray())
            ' The description is rebuilt from the remaining table, filter and field, one part per
            ' line.
            Assert.Equal("数据源:<orders>" & vbCrLf & "筛选条件:<orders.qty > 1 OR orders.price < 5>" & vbCrLf & "结果数据:" & vbCrLf & "<qty=orders.qty>", desc)
            Assert.Empty(db.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub RemovingEveryTableDropsTheFields()
        Using db = MakeDb()
            Dim id As Integer = 0
            Design(id, Sub(f)
                           Ui.SetText(f, "txtName", "swap")
                           PickTables(f, "cmdSelTable", {"customers"})
                           PickFields(f, "customers.city")
                           ' Unticks every table, so the customers.city field picked earlier is
                           ' dropped before orders is added.
                           PickTables(f, "cmdSelTable", {})
                           PickTables(f, "cmdSelTable", {"orders"})
                           PickFields(f, "orders.qty")
                           Ui.Click(f, "cmdOK")
                       End Sub)
            Assert.Equal({"qty=orders.qty"}, Repo().GetOne(id).Fields.Select(Function(x) x.Name & "=" & x.Expr).ToArray())
            Assert.Empty(db.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub CompoundViewSavedAndReopened()
        Using db = MakeDb()
            Dim id As Integer = 0
            Dim ret = Design(id, Sub(f)
                                     Ui.SetText(f, "txtName", "moves")
                                     ' Mode 1 switches to the compound layout, with its own
                                     ' data-source button btnDs.
                                     SetMode(f, 1)
                                     PickTables(f, "btnDs", {"orders", "refunds"})
                                     Assert.Equal("orders,refunds", Ui.Find(Of Control)(f, "txtDs").Text)
                                     Dim flt = Grid(f, "grdFilter"), flds = Grid(f, "grdFields")
                                     ' The filter grid gets one row per table, with its filter
                                     ' empty.
                                     Assert.Equal({"orders|", "refunds|"}, Rows(flt))
                                     NextExp("orders.qty > 0")
                                     ' Row 0, column 1 opens the expression editor armed just
                                     ' above; the next two lines do the same for refunds.
                                     flt.RaisePopup(0, 1)
                                     NextExp("refunds.reason <> ''")
                                     flt.RaisePopup(1, 1)
                                     Assert.Equal({"orders|orders.qty > 0", "refunds|refunds.reason <> ''"}, Rows(flt))
                                     ' Batch add: the chosen fields of orders, with refunds' same-named fields beside them.
                                     Ui.OnShown(Of frmDgn_SelectViewFldUnion)(Sub(u)
                                                                                  Ui.SetText(u, "cboTable", "orders")
                                                                                  ' Ticked in any order, the rows come out in the
                                                                                  ' table's column order: customer, qty, price.
                                                                                  Tick(Ui.Find(Of CheckedListBox)(u, "lstFields"), "customer", "price", "qty")
                                                                                  Ui.Click(u, "cmdOk")
                                                                              End Sub)
                                     Ui.Click(f, "btnBatchAdd")
                                     ' The middle value is grid column 2; refunds has no price, so
                                     ' its cell in the price row is empty.
                                     Assert.Equal({"customer|customer|customer", "qty|qty|qty", "price||price"}, Rows(flds))
                                     ' refunds has no price: its cell is filled through the popup, then the row moves up.
                                     NextExp("0")
                                     ' Fills that empty cell with 0 through the editor armed just
                                     ' above.
                                     flds.RaisePopup(2, 2)
                                     ' The price row ends up above qty.
                                     Ui.Click(f, "cmdUp")
                                     Assert.Equal({"customer|customer|customer", "price|0|price", "qty|qty|qty"}, Rows(flds))
                                     ' An added row deleted again.
                                     Ui.Click(f, "cmdAdd")
                                     ' Row 3 is the added blank row; checking it makes it the one
                                     ' cmdDel removes.
                                     flds.set_Checked(3, True)
                                     Ui.Click(f, "cmdDel")
                                     ' Back to the three filled rows.
                                     Assert.Equal(3, flds.RowCount)
                                     Ui.Click(f, "cmdOK")
                                 End Sub)
            Assert.Equal(DialogResult.OK, ret)
            Assert.Empty(db.Messages)
            Dim v = Repo().GetOne(id)
            Assert.Equal(CESEnum_ViewDefineType.CESEnum_ViewDefineType_Union, v.DefineType)
            Assert.Equal("orders,refunds", v.BaseTables)
            ' Each table with its filter and its fields as alias=expression:type; the 0 filled in
            ' for the refunds price is stored as both alias and expression.
            Assert.Equal("orders[orders.qty > 0]customer=orders.customer:1/price=orders.price:2/qty=orders.qty:2," &
                         "refunds[refunds.reason <> '']customer=refunds.customer:1/0=0:2/qty=refunds.qty:2",
                         Stored(id).Split(";"c).Last())
            Assert.Equal({"customer", "price", "qty"}, v.Fields.Select(Function(x) x.Name).ToArray())
            Dim before = Stored(id)

            Dim shown As String() = Nothing
            ' Reopened through Design, with the class found from the stored record.
            Design(id, Sub(f)
                           shown = Rows(Grid(f, "grdFields")).Concat(Rows(Grid(f, "grdFilter"))).ToArray()
                           Ui.Click(f, "cmdOK")
                       End Sub)
            ' Fields first, then filters: the grids show what was saved.
            Assert.Equal({"customer|customer|customer", "price|0|price", "qty|qty|qty", "orders|orders.qty > 0", "refunds|refunds.reason <> ''"}, shown)
            Assert.Equal(before, Stored(id))
            Assert.Empty(db.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub PasteIntoOneTableFillsTheOthersSameNamedFieldAndIsVerified()
        Using db = MakeDb()
            Dim id As Integer = 0
            Design(id, Sub(f)
                           SetMode(f, 1)
                           PickTables(f, "btnDs", {"orders", "refunds"})
                           Dim flds = Grid(f, "grdFields")
                           Ui.Click(f, "cmdAdd")
                           ' Pasting qty into one table's cell also fills the name and the other
                           ' table's same-named field.
                           flds.PastePop(0, 2, "qty")
                           Assert.Equal({"qty|qty|qty"}, Rows(flds))
                           Ui.Click(f, "cmdAdd")
                           ' Row 0 is unticked before pasting into row 1.
                           flds.set_Checked(0, False)
                           ' orders has no such column, so the paste is refused and the row stays
                           ' empty.
                           flds.PastePop(1, 1, "orders.nosuch")
                           Assert.Equal({"qty|qty|qty", "||"}, Rows(flds))
                           ' Single also proves that the refused paste raised exactly one message.
                           Assert.Contains("nosuch", db.Messages.Single())
                           ' Delete on a cell clears it.
                           flds.ClearPop(0, 1)
                           Assert.Equal("|qty|qty", Rows(flds)(0))
                       End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub DirectSqlViewSavedAndReopened()
        Using db = MakeDb()
            Dim id As Integer = 0
            Const sql As String = "SELECT o.customer, c.city FROM orders o JOIN customers c ON c.customer = o.customer"
            Assert.Equal(DialogResult.OK, Design(id, Sub(f)
                                                         Ui.SetText(f, "txtName", "bycity")
                                                         SetMode(f, 2)
                                                         Ui.SetText(f, "txtSql", sql)
                                                         Ui.Click(f, "cmdOK")
                                                     End Sub))
            Dim before = Stored(id)
            ' The first seven fields are the name, DefineType 2, then empty BaseTables, Filter,
            ' JoinCond and Description, then the SQL.
            Assert.Equal("bycity;2;;;;;" & sql, String.Join(";", before.Split(";"c).Take(7)))
            Dim shown As String = Nothing
            Design(id, Sub(f)
                           shown = Ui.Find(Of Control)(f, "txtSql").Text
                           Ui.Click(f, "cmdOK")
                       End Sub)
            Assert.Equal(sql, shown)
            ' Pressing OK again without changes stores the same record.
            Assert.Equal(before, Stored(id))
            Assert.Empty(db.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub DirectSqlIsOfferedOnlyWhenTheSettingIsOn()
        Using db = MakeDb()
            ' Set after MakeDb, which turns it on.
            gESConf.DirectSql = False
            Dim n As Integer
            ' No OK is pressed, so Design's Cancel closes the dialog.
            Design(0, Sub(f) n = Ui.Find(Of ComboBox)(f, "cboDirectSql").Items.Count)
            ' Two modes are offered, without the direct SQL one.
            Assert.Equal(2, n)
        End Using
    End Sub

    <Fact>
    Public Sub VerifyRefusesAndNothingIsSaved()
        Using db = MakeDb()
            ' An existing view name for the duplicate check.
            db.Exec("INSERT INTO es_views(name) VALUES('Taken')")
            Dim expect As New List(Of String)
            ' Each case: set the dialog up, press OK, the dialog stays open with the message.
            Dim check = Sub(message As String, setup As Action(Of Form))
                            Design(0, Sub(f)
                                          setup(f)
                                          Ui.Click(f, "cmdOK")
                                          ' The refused OK leaves the dialog visible; Design then
                                          ' cancels it.
                                          Assert.True(f.Visible)
                                      End Sub)
                            ' Each refusal's message is the latest one collected.
                            Assert.Contains(message, db.Messages.Last())
                            expect.Add(message)
                        End Sub
            ' Whitespace alone counts as no name.
            check("请输入视图名称", Sub(f) Ui.SetText(f, "txtName", "  "))
            ' Names clash regardless of case: taken matches the stored Taken, and the message
            ' quotes the typed name.
            check("视图名称 taken 已存在", Sub(f) Ui.SetText(f, "txtName", "taken"))
            ' A slash in the name is refused with a message quoting the name.
            check("a/b", Sub(f) Ui.SetText(f, "txtName", "a/b"))
            ' A table with no result fields is refused.
            check("请选择结果字段", Sub(f)
                                 Ui.SetText(f, "txtName", "v")
                                 PickTables(f, "cmdSelTable", {"orders"})
                             End Sub)
            check("请输入SQL语句", Sub(f)
                                Ui.SetText(f, "txtName", "v")
                                SetMode(f, 2)
                            End Sub)
            check("SQL语句无效", Sub(f)
                               Ui.SetText(f, "txtName", "v")
                               SetMode(f, 2)
                               Ui.SetText(f, "txtSql", "SELECT nosuch FROM orders")
                           End Sub)
            ' The refusal of the invalid SQL also names nosuch.
            Assert.Contains("nosuch", db.Messages.Last())
            check("请添加表达式", Sub(f)
                               Ui.SetText(f, "txtName", "v")
                               SetMode(f, 1)
                               PickTables(f, "btnDs", {"orders", "refunds"})
                               ' One row with only a name pasted and no table expression.
                               Grid(f, "grdFields").RowCount = 1
                               Grid(f, "grdFields").PastePop(0, 1, "orders.price")
                           End Sub)
            check("结果集名称 qty 重复", Sub(f)
                                    Ui.SetText(f, "txtName", "v")
                                    SetMode(f, 1)
                                    PickTables(f, "btnDs", {"orders"})
                                    Dim flds = Grid(f, "grdFields")
                                    ' Two rows that both paste orders.qty produce the result name
                                    ' qty twice.
                                    flds.RowCount = 2
                                    flds.PastePop(0, 1, "orders.qty")
                                    flds.set_Checked(0, False)
                                    flds.PastePop(1, 1, "orders.qty")
                                End Sub)
            ' Every case added exactly one message.
            Assert.Equal(expect.Count, db.Messages.Count)
            ' Only the Taken row exists, so no refused OK stored anything.
            Assert.Equal(1L, db.Scalar("SELECT count(*) FROM es_views"))
        End Using
    End Sub

    <Fact>
    Public Sub SaveAsStoresACopyUnderTheNewName()
        Using db = MakeDb()
            Dim id As Integer = 0
            Design(id, Sub(f)
                           Ui.SetText(f, "txtName", "bycity")
                           SetMode(f, 2)
                           Ui.SetText(f, "txtSql", "SELECT city FROM customers")
                           Ui.Click(f, "cmdOK")
                       End Sub)
            ' Arms the save-as input, which proposes the current name with _1 appended before the
            ' test types its own.
            Dim saveAs = Sub(newName As String)
                             Ui.OnShown(Of FrmPubInput)(Sub(p)
                                                            Assert.Equal("bycity_1", Ui.Find(Of Control)(p, "txtValue").Text)
                                                            Ui.SetText(p, "txtValue", newName)
                                                            Ui.Click(p, "cmdOk")
                                                        End Sub)
                         End Sub
            Dim ret = Design(id, Sub(f)
                                     saveAs("BYCITY")
                                     Ui.Click(f, "cmdSaveAs")
                                     ' BYCITY clashes with bycity regardless of case, so nothing
                                     ' is saved and the designer stays open.
                                     Assert.True(f.Visible)
                                     Ui.SetText(f, "txtSql", "SELECT city, customer FROM customers")
                                     Ui.SetText(f, "txtRemark", "by city")
                                     Ui.PickNewClass(f, "btnSelectClass", "Copies")
                                     ' The second try again proposes bycity_1, then goes through
                                     ' and ends the dialog with OK.
                                     saveAs("bycity copy")
                                     Ui.Click(f, "cmdSaveAs")
                                 End Sub)
            Assert.Equal(DialogResult.OK, ret)
            Assert.Contains("视图名称 BYCITY 已存在", db.Messages.Single())
            Dim copyId = CInt(db.Scalar("SELECT id FROM es_views WHERE name='bycity copy'"))
            Dim copy = Repo().GetOne(copyId)
            ' The copy takes the edits made in the dialog: SQL, remark and class.
            Assert.Equal("SELECT city, customer FROM customers", copy.SelectStmt)
            Assert.Equal("by city", copy.Remark)
            Assert.Equal("Copies", db.Scalar("SELECT name FROM es_classes WHERE id=@p0", copy.ClassId))
            ' The original keeps its first SQL.
            Assert.Equal("SELECT city FROM customers", Repo().GetOne(id).SelectStmt)
        End Using
    End Sub
End Class
