Imports Ocx11

Public Class Std2dBarcodeTests
    ''' <summary>Opens the model dialog, runs the action on it, cancels if it is still open; True and the name on OK.</summary>
    Private Shared Function Run(action As Action(Of Form), Optional id As Integer = 0, Optional classId As Integer = 0, Optional ByRef name As String = "") As Boolean
        ' Registered before ShowAndReturn, which returns only once the form closes. Cancel is
        ' clicked when the action leaves the form open.
        Ui.OnShown(Of frmAdm_Std2dBarcode)(
            Sub(f)
                action(f)
                If f.Visible Then Ui.Click(f, "cmdCancel")
            End Sub)
        Using frm As New frmAdm_Std2dBarcode
            ' id 0 and classId 0 open a new model; name returns the saved name through the ByRef
            ' parameter.
            Return frm.ShowAndReturn(id, classId, False, name)
        End Using
    End Function

    ''' <summary>Edits a grid cell as a user does: begin, type, end (which raises CellEndEdit).</summary>
    Private Shared Sub EditCell(g As DataGridView, row As Integer, col As Integer, text As String)
        ' BeginEdit acts on the current cell, and EditingControl exists only between BeginEdit and
        ' EndEdit.
        g.CurrentCell = g.Rows(row).Cells(col)
        g.BeginEdit(True)
        g.EditingControl.Text = text
        g.EndEdit()
    End Sub

    ''' <summary>Types the part count (leaving the box resizes the grids), the separator and the part meanings.</summary>
    Private Shared Sub SetParts(f As Form, separator As String, ParamArray names() As String)
        Ui.SetText(f, "txtPartNum", CStr(names.Length))
        ' Without this focus change, grd would not have the rows that EditCell writes to.
        Ui.Find(Of Control)(f, "txtPartNum").Select()
        Ui.Find(Of Control)(f, "txtName").Select()
        Ui.SetText(f, "txtSplitChars", separator)
        For i = 0 To names.Length - 1
            ' Meanings are typed into column 0 but read back through Cells with index 1, the same
            ' index offset FillGrid shows.
            EditCell(Ui.Find(Of MyGrid)(f, "grd"), i, 0, names(i))
        Next
    End Sub

    Private Shared Sub SetTestValues(f As Form, ParamArray values() As String)
        ' Tab 1 holds grdContent, and test values go into its column 1.
        Ui.Find(Of TabControl)(f, "tabCtrlMain").SelectedIndex = 1
        For i = 0 To values.Length - 1
            EditCell(Ui.Find(Of MyGrid)(f, "grdContent"), i, 1, values(i))
        Next
    End Sub

    Private Shared Function Cells(f As Form, grid As String, col As Integer) As String
        Dim g = Ui.Find(Of MyGrid)(f, grid)
        ' Joining the row texts with ";" lets one assertion check a whole column.
        Return String.Join(";", Enumerable.Range(0, g.RowCount).Select(Function(r) g.Text(r, col)))
    End Function

    ''' <summary>
    ''' Answers the next file dialog (Mono's own form) with a path, as a user types it and presses
    ''' Enter. The dialog starts in the last folder used, else on the desktop, which must exist.
    ''' </summary>
    Private Shared Sub AnswerFileDialog(path As String)
        ' The file dialog may open on the desktop, so that folder has to exist.
        IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
        Dim started As Date = Now
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                ' Polls every 50 ms for a visible form with an accept button that is not one of
                ' the application's BaseDialogForm dialogs. After 30 seconds without one, the
                ' timer stops and nothing is typed.
                Dim dlg = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Visible AndAlso x.AcceptButton IsNot Nothing AndAlso Not TypeOf x Is BaseDialogForm)
                If dlg Is Nothing AndAlso (Now - started).TotalSeconds < 30 Then Return
                timer.Stop()
                If dlg Is Nothing Then Return
                ' The first editable drop-down in the dialog receives the path before the accept
                ' button is pressed.
                Dim box = AllControls(dlg).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                box.Text = path
                DirectCast(dlg.AcceptButton, Button).PerformClick()
            End Sub
        timer.Start()
    End Sub

    Private Shared Function AllControls(c As Control) As IEnumerable(Of Control)
        ' Walks the whole control tree depth-first, listing each control before its children.
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

    <Fact>
    Public Sub ModelWithThreePartsSavedInAClassAndReadBack()
        Using db As New TestDb()
            Dim name As String = ""
            Assert.True(Run(Sub(f)
                                Ui.PickNewClass(f, "btnSelectStdClass", "Labels")
                                Ui.SetText(f, "txtName", " Goods label ")
                                SetParts(f, "|", "Code", "Batch", "Date")
                                Ui.OnShown(Of frmPub_SelSymbol)(Sub(s)
                                                                    Dim lst = Ui.Find(Of ListBox)(s, "lstSymbol")
                                                                    lst.SelectedItem = lst.Items.Cast(Of CboItem)().First(Function(x) CStr(x.Id) = "GS")
                                                                    Ui.Click(s, "cmdOk")
                                                                End Sub)
                                Ui.Click(f, "btnInsertSymbol")
                                Ui.Click(f, "cmdOk")
                            End Sub, name:=name))
            Assert.Equal("Goods label", name)
            Assert.Empty(db.Messages)
            Dim classId = db.Scalar("SELECT id FROM es_classes WHERE kind='std5' AND name='Labels'")
            Assert.Equal(classId, db.Scalar("SELECT classid FROM es_2dbarcodes WHERE name='Goods label' AND partnum=3 AND splitchars='|{GS}' AND creuname='tester'"))
            ' Parts are read back in the order of no, which is the order they were typed.
            Assert.Equal("Code,Batch,Date", db.Scalar("SELECT group_concat(name, ',') FROM (SELECT name FROM es_2dbarcodeparts ORDER BY no)"))

            Dim shown As String = ""
            Assert.True(Run(Sub(f)
                                shown = String.Join("/", {"txtName", "txtPartNum", "txtSplitChars", "txtClass"}.Select(Function(n) Ui.Find(Of Control)(f, n).Text)) &
                                        "/" & Cells(f, "grd", 1) & "/" & Cells(f, "grdContent", 1)
                                Ui.Click(f, "cmdOk")
                            End Sub, 1, CInt(classId)))
            Assert.Equal("Goods label/3/|{GS}/Labels/Code;Batch;Date/Code;Batch;Date", shown)
            Assert.Equal(3L, db.Scalar("SELECT count(*) FROM es_2dbarcodeparts WHERE id <= 3"))
            Assert.Equal(3L, db.Scalar("SELECT count(*) FROM es_2dbarcodeparts"))
        End Using
    End Sub

    <Fact>
    Public Sub OkRefusesAnIncompleteModel()
        Using db As New TestDb()
            ' Each case starts from a valid model, named Label with one part A, and breaks one
            ' thing. OK must fail and show exactly that case's message, and no model row may be
            ' written.
            Dim cases As New List(Of KeyValuePair(Of Action(Of Form), String)) From {
                New KeyValuePair(Of Action(Of Form), String)(Sub(f) Ui.SetText(f, "txtName", "  "), "请输入模型名称"),
                New KeyValuePair(Of Action(Of Form), String)(Sub(f) Ui.SetText(f, "txtPartNum", ""), "请输入项数59523"),
                New KeyValuePair(Of Action(Of Form), String)(Sub(f) Ui.SetText(f, "txtPartNum", "0"), "项数需要输入正整数，请重新输入。59524"),
                New KeyValuePair(Of Action(Of Form), String)(Sub(f) SetParts(f, "", "A", "B"), "项数超过 1 项时，请输入分隔符。59525"),
                New KeyValuePair(Of Action(Of Form), String)(Sub(f) SetParts(f, "|", "A", " ", "C"), "请输入第 2 行的含义。59526"),
                New KeyValuePair(Of Action(Of Form), String)(Sub(f) SetParts(f, "|", "A", "B", "a"), "第 3 行的含义 a 重复了，请重新输入。59527"),
                New KeyValuePair(Of Action(Of Form), String)(Sub(f) Ui.Find(Of CheckBox)(f, "chkLogo").Checked = True, "请先选择图标文件。59532")}
            For Each c In cases
                Assert.False(Run(Sub(f)
                                     Ui.SetText(f, "txtName", "Label")
                                     SetParts(f, "|", "A")
                                     c.Key.Invoke(f)
                                     Ui.Click(f, "cmdOk")
                                 End Sub))
                Assert.Equal(c.Value, db.Messages.Last())
            Next
            Assert.Equal(cases.Count, db.Messages.Count)
            Assert.Equal(0L, db.Scalar("SELECT count(*) FROM es_2dbarcodes"))
        End Using
    End Sub

    <Fact>
    Public Sub QrCodeOfThreeValuesDecodesBackIntoItsParts()
        Using db As New TestDb()
            Dim content = "", decoded = "", codeType = ""
            Run(Sub(f)
                    Ui.SetText(f, "txtName", "Label")
                    ' The separator "|{GS}" turns into "|" followed by ChrW(29), the ASCII group
                    ' separator. Because the value is split on the whole separator, "B|2" survives
                    ' the round trip even though it contains "|".
                    SetParts(f, "|{GS}", "Code", "Batch", "Date")
                    SetTestValues(f, "A-1", "B|2", "2024-03-05")
                    content = Ui.Find(Of Control)(f, "txtContent").Text
                    Ui.Click(f, "btnEncode")
                    Ui.Click(f, "btnDecodeOnEncoder")
                    decoded = Cells(f, "grdContentOnPageDecoder", 1) & "=" & Cells(f, "grdContentOnPageDecoder", 2)
                    codeType = Ui.Find(Of Control)(f, "txtCodeType").Text
                End Sub)
            Assert.Equal("A-1|" & ChrW(29) & "B|2|" & ChrW(29) & "2024-03-05", content)
            Assert.Equal("Code;Batch;Date=A-1;B|2;2024-03-05", decoded)
            ' QR_CODE is the type the decoder reports when no code type was picked.
            Assert.Equal("QR_CODE", codeType)
            Assert.Empty(db.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub ImageSavedAsPngAndSvgAndTheFileDecoded()
        Using db As New TestDb()
            Dim png = IO.Path.ChangeExtension(db.File, ".png"), svg = IO.Path.ChangeExtension(db.File, ".svg")
            Dim decoded = ""
            Run(Sub(f)
                    Ui.SetText(f, "txtName", "Label")
                    SetParts(f, "-", "Code", "Batch")
                    SetTestValues(f, "A1", "B2")
                    Ui.Click(f, "btnEncode")
                    ' Armed just before each click, because the save and open dialogs block until
                    ' answered.
                    AnswerFileDialog(png)
                    Ui.Click(f, "btnEncoderSave")
                    AnswerFileDialog(svg)
                    Ui.Click(f, "btnEncoderSave")
                    Ui.Find(Of TabControl)(f, "tabCtrlMain").SelectedIndex = 2
                    AnswerFileDialog(png)
                    Ui.Click(f, "btnSelectBarcodeImageFileForDecoding")
                    Ui.Click(f, "btnDecodeOnDecoder")
                    decoded = Cells(f, "grdContentOnPageDecoder", 2)
                End Sub)
            Assert.Equal("A1;B2", decoded)
            ' A PNG file's bytes 1 to 3 read "PNG", and the SVG file is text containing an svg
            ' element.
            Assert.Equal("PNG", Text.Encoding.ASCII.GetString(IO.File.ReadAllBytes(png), 1, 3))
            Assert.Contains("<svg", IO.File.ReadAllText(svg))
            IO.File.Delete(png)
            IO.File.Delete(svg)
            Assert.Empty(db.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub EncodeRefusesAMissingOrBadItfValue()
        Using db As New TestDb()
            Dim encoded As New List(Of Boolean)
            Run(Sub(f)
                    Ui.SetText(f, "txtName", "Label")
                    SetParts(f, "|", "Code")
                    Ui.Find(Of TabControl)(f, "tabCtrlMain").SelectedIndex = 1
                    ' The first Encode, with no test value, is refused with the missing-value
                    ' message.
                    Ui.Click(f, "btnEncode")
                    Ui.Find(Of MyNoEditCbo)(f, "cboCodeType").ItemData = CESEnum_CodeType.eITF
                    ' Under ITF, "12345" is an odd digit count, "1234" is too short and "12a4"
                    ' holds a non-digit. Only "123456" produces an image.
                    For Each v In {"12345", "1234", "12a4", "123456"}
                        SetTestValues(f, v)
                        Ui.Click(f, "btnEncode")
                        encoded.Add(Ui.Find(Of PictureBox)(f, "picEncodedBarCode").Image IsNot Nothing)
                    Next
                End Sub)
            Assert.Equal({"请先在表格中输入测试值。59528", "测试值必须为偶数个数字。", "测试值长度应大于5位数。", "测试值必须为偶数个数字。"}, db.Messages)
            Assert.Equal({False, False, False, True}, encoded)
        End Using
    End Sub

    <Fact>
    Public Sub MovingAPartMovesItInAllThreeGrids()
        Using db As New TestDb()
            Dim order As String() = Nothing
            Run(Sub(f)
                    SetParts(f, "|", "A", "B", "C")
                    ' A row-header click selects the row but leaves the current cell where it was.
                    Dim g = Ui.Find(Of MyGrid)(f, "grd")
                    ' Move up acts on the selected row, row 2 (C), rather than the current cell at
                    ' row 0. That swaps C and B in all three grids.
                    g.CurrentCell = g.Rows(0).Cells(0)
                    g.ClearSelection()
                    g.Rows(2).Selected = True
                    Ui.Click(f, "btnMoveUp")
                    order = {Cells(f, "grd", 1), Cells(f, "grdContent", 1), Cells(f, "grdContentOnPageDecoder", 1)}
                End Sub)
            Assert.Equal({"A;C;B", "A;C;B", "A;C;B"}, order)
        End Using
    End Sub

    ''' <summary>
    ''' The test expects a move made before the test tabs are first shown to survive showing them.
    ''' The second Move up lifts C again, to the top, which means the selection followed C to row 1.
    ''' </summary>
    <Fact>
    Public Sub TestGridsKeepThePartWhenTheirTabsAreFirstShown()
        Using db As New TestDb()
            Dim order As String() = Nothing
            Run(Sub(f)
                    SetParts(f, "|", "A", "B", "C")
                    Dim g = Ui.Find(Of MyGrid)(f, "grd")
                    g.ClearSelection()
                    g.Rows(2).Selected = True
                    Ui.Click(f, "btnMoveUp")
                    Application.DoEvents()
                    Dim tabs = Ui.Find(Of TabControl)(f, "tabCtrlMain")
                    For Each i In {1, 2, 0}
                        tabs.SelectedIndex = i
                        Application.DoEvents()
                    Next
                    Ui.Click(f, "btnMoveUp")
                    order = {Cells(f, "grd", 1), Cells(f, "grdContent", 1), Cells(f, "grdContentOnPageDecoder", 1)}
                End Sub)
            Assert.Equal({"C;A;B", "C;A;B", "C;A;B"}, order)
        End Using
    End Sub
End Class
