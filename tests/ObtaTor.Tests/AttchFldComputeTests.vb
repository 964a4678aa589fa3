Imports ESCore

Public Class AttchFldComputeTests
    ''' <summary>
    ''' Builds a database with a real orders table and registers it as rt table 1 (rtid 10) with its
    ''' three fields numbered 1 to 3. That is why a new attached field is expected to get No 4 and
    ''' RtId 10.
    ''' </summary>
    Private Shared Function MakeDb() As TestDb
        Dim db As New TestDb()
        db.Exec("CREATE TABLE orders(id INTEGER, qty INTEGER, price NUMERIC(10,2))")
        db.Exec("INSERT INTO es_rttables(id, rtid, name) VALUES(1, 10, 'orders')")
        db.Exec("INSERT INTO es_rtfields(rttid, no, name) VALUES(1,1,'id'),(1,2,'qty'),(1,3,'price')")
        Return db
    End Function

    ''' <summary>
    ''' Reads rt table 1 afresh from the database on each call, so a test sees only what the dialog
    ''' actually saved, not the object it edited in memory.
    ''' </summary>
    Private Shared Function Load() As ESRtTable
        Dim repo As New ESRtTableRepo
        repo.Connect(gESServer, "", "")
        Return repo.GetOne(1)
    End Function

    ''' <summary>Opens the dialog, fills the name and (through the expression editor) the formula, presses OK.</summary>
    Private Shared Function Run(tab As ESRtTable, fld As ESAttchField, name As String, formula As String, Optional finish As String = "cmdOk") As DialogResult
        ' The handlers are registered before the dialog opens because ShowAndReturn blocks. The
        ' editor's handler must likewise be in place before btnExpr is clicked. A Nothing formula
        ' skips the editor and leaves the field's expression as it was.
        Ui.OnShown(Of frmDgn_AttchFldCompute)(
            Sub(f)
                Ui.SetText(f, "txtName", name)
                If formula IsNot Nothing Then
                    Ui.OnShown(Of frmDgn_Exp)(Sub(e)
                                                   Ui.SetText(e, "txtExp", formula)
                                                   Ui.Click(e, "cmdOk")
                                               End Sub)
                    Ui.Click(f, "btnExpr")
                End If
                Ui.Click(f, "cmdOk")
                ' When OK is refused the dialog stays open, so Cancel is clicked to close it, and
                ' ShowAndReturn then gives Cancel instead of waiting forever.
                If f.Visible Then Ui.Click(f, "cmdCancel")
            End Sub)
        Using frm As New frmDgn_AttchFldCompute
            Return frm.ShowAndReturn(tab, fld)
        End Using
    End Function

    <Fact>
    Public Sub NewFieldSavedAndEditKeepsItsId()
        Using db = MakeDb()
            ' The name is typed with spaces around it, and the saved name is expected without
            ' them.
            Assert.Equal(DialogResult.OK, Run(Load(), Nothing, " total ", "orders.qty * orders.price"))
            Dim saved = Load().AttchFields.Single()
            Assert.Equal("total", saved.Name)
            Assert.Equal("orders.qty * orders.price", saved.AttchExpr)
            Assert.Equal(4, saved.No)
            Assert.Equal(10, saved.RtId)
            Assert.Equal(CESEnum_AttchFldType.AFT_Compute_Field, saved.AttchType)

            Dim tab = Load()
            ' Editing with no formula must keep the stored expression and the row's Id.
            Assert.Equal(DialogResult.OK, Run(tab, tab.AttchFields(0), "amount", Nothing))
            Dim edited = Load().AttchFields.Single()
            Assert.Equal(saved.Id, edited.Id)
            Assert.Equal("amount", edited.Name)
            Assert.Equal("orders.qty * orders.price", edited.AttchExpr)
            Assert.Empty(db.Messages)
            ' qty is a field of the table itself, so the rename is refused. The field object
            ' passed in keeps the name from the previous save.
            Assert.Equal(DialogResult.Cancel, Run(tab, tab.AttchFields(0), "qty", Nothing))
            Assert.Equal("amount", tab.AttchFields(0).Name)
        End Using
    End Sub

    <Fact>
    Public Sub RefusedNamesAndFormulaSaveNothing()
        Using db = MakeDb()
            Dim tab = Load()
            ' The clash check ignores case, so QTY is refused because of the table's qty field.
            ' The refused new field is also not added to the loaded table.
            Assert.Equal(DialogResult.Cancel, Run(tab, Nothing, "QTY", "orders.qty + 1"))
            Assert.Contains("QTY", db.Messages.Last())
            Assert.Empty(tab.AttchFields)
            Assert.Equal(DialogResult.Cancel, Run(Load(), Nothing, "  ", "orders.qty + 1"))
            Assert.Equal("请输入字段名", db.Messages.Last())
            Assert.Equal(DialogResult.Cancel, Run(Load(), Nothing, "1st", "orders.qty + 1"))
            Assert.Contains("1st", db.Messages.Last())
            Assert.Equal(DialogResult.Cancel, Run(Load(), Nothing, "total", Nothing))
            Assert.Equal("请输入计算公式", db.Messages.Last())
            ' Each of the four refusals shows exactly one message, and none of them writes a row.
            Assert.Equal(4, db.Messages.Count)
            Assert.Equal(0L, db.Scalar("SELECT count(*) FROM es_attchfields"))
        End Using
    End Sub

    <Fact>
    Public Sub EditorRefusesAnInvalidFormulaAndCancelKeepsTheOld()
        Using db = MakeDb()
            Dim shown As String = Nothing
            Ui.OnShown(Of frmDgn_AttchFldCompute)(
                Sub(f)
                    Ui.SetText(f, "txtName", "total")
                    ' The field starts from a valid expression, so the test can check that
                    ' cancelling the editor leaves it in place.
                    Ui.SetText(f, "txtExpr", "orders.qty")
                    Ui.OnShown(Of frmDgn_Exp)(Sub(e)
                                                   Ui.SetText(e, "txtExp", "orders.nosuch + 1")
                                                   Ui.Click(e, "cmdOk")
                                                   ' The editor stays open after OK because the formula
                                                   ' names an unknown column; Cancel then closes it.
                                                   Assert.True(e.Visible)
                                                   Ui.Click(e, "cmdCancel")
                                               End Sub)
                    Ui.Click(f, "btnExpr")
                    ' This is read inside the handler, while the dialog is still open, to see what
                    ' the cancelled editor left in the field.
                    shown = Ui.Find(Of Control)(f, "txtExpr").Text
                    Ui.Click(f, "cmdCancel")
                End Sub)
            Using frm As New frmDgn_AttchFldCompute
                frm.ShowAndReturn(Load())
            End Using
            ' The only message is the editor's refusal, and it names the unknown column.
            Assert.Contains("nosuch", db.Messages.Single())
            Assert.Equal("orders.qty", shown)
        End Using
    End Sub
End Class
