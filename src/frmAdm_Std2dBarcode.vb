' Runs a modal dialog that creates or edits one barcode standard, covering QR, PDF-417, Data
' Matrix and several linear symbologies. ShowAndReturn sets the item id and class, then shows the
' form and reports whether the user saved, the saved name and whether a class was added. On load
' the repository is connected, the grids and combos are built, and an existing item is copied into
' the controls by ShowData; on OK, GetVaild checks the inputs, SetEntity copies them back into
' mItem, and the repository saves it. The part grid grd, the test-value grid grdContent and the
' decode grid grdContentOnPageDecoder are kept aligned row for row in count, order and part names.
' The encoder tab joins the test values with the separator and encodes them through mEdoc, and the
' decoder tab decodes an image and splits its text back into those rows. Option Compare Text makes
' the = string comparisons in this form ignore case.
Option Compare Text

Imports MetroFramework
Imports System.Drawing.Text
Imports System.IO
Imports System.Xml

''' <summary>
''' 模型管理的新建/编辑功能
''' </summary>
''' <remarks></remarks>
Public Class frmAdm_Std2dBarcode

    ''' <summary>
    ''' Id of the item being edited; 0 means a new item, and the Load handler then skips reading
    ''' from the repository.
    ''' </summary>
    Dim mnItemId As Integer = 0
    ''' <summary>
    ''' Entity bound to the form; Load replaces it with the stored item, and SetEntity overwrites
    ''' its fields just before saving.
    ''' </summary>
    Dim mItem As New ESStd2dBarCode
    Dim mRepo As New ESStd2dBarCodeRepo

    Dim mEdoc As New EsBarcode.BarcodeHelper     '编码类
    Dim mnClassId As Integer                     '当前设计的标准的分类id
    Dim mstrClassFullName As String              '当前设计的标准的分类名称
    ''' <summary>
    ''' Stays True once any class is added through the class picker, and is returned through
    ''' ShowAndReturn's addNew even when the dialog is cancelled.
    ''' </summary>
    Dim mbAddNewClass As Boolean = False

    ''' <summary>
    ''' Logo file name and full path picked by btnSelFile or loaded from the item; SetEntity only
    ''' stores them when chkLogo is checked.
    ''' </summary>
    Dim mLogoName As String
    Dim mLogoPath As String

    ''' <summary>
    ''' Used to parse TextStyle in ShowData; SetEntity replaces it with a fresh document before
    ''' building the style XML, so the two uses never share nodes.
    ''' </summary>
    Dim objXml As XmlDocument = New XmlDocument

    ''' <summary>
    ''' 显示并返回是否有修改
    ''' </summary>
    ''' <param name="id">编辑的模型id</param>
    ''' <param name="classId">模型所属分类</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ShowAndReturn(Optional id As Integer = 0,
                                  Optional classId As Integer = 0,
                                  Optional ByRef addNew As Boolean = False,
                                  Optional ByRef name As String = "") As Boolean
        ' An id of 0 leaves mnItemId at its default 0, which makes Load treat the dialog as a new
        ' item.
        If id <> 0 Then
            mnItemId = id
        End If
        mnClassId = classId
        ' The class full name is looked up once here and shown in txtClass before the form opens;
        ' class 0 shows an empty name.
        If mnClassId <> 0 Then
            Dim client = New ESStdClassRepo
            client.Connect(gx.shy, "", "")
            Dim stditem = client.GetOne(mnClassId)
            mstrClassFullName = stditem.FullName
        Else
            mstrClassFullName = ""
        End If
        txtClass.Text = mstrClassFullName
        ' Blocks until the form closes; only btnOk_Click sets DialogResult to OK, and it does so
        ' only after a successful save.
        Me.ShowDialog()
        If DialogResult = DialogResult.OK Then
            name = mItem.Name
        End If
        ' Set whatever the dialog result is, so a class added during a cancelled edit is still
        ' reported to the caller.
        addNew = mbAddNewClass
        Return DialogResult = DialogResult.OK
    End Function

    ''' <summary>
    ''' 加载二维码符号结果
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReloadResult()
        ' The three values are filled by GetResultFound; b controls whether the extended-result
        ' button is shown.
        Dim b As Boolean
        Dim typeStr As String = String.Empty
        Dim dataStr As String = String.Empty
        b = False

        mEdoc.GetResultFound(typeStr, dataStr, b)

        txtCodeType.Text = typeStr
        txtDecoderContent.Text = dataStr
        btnExtendedResult.Visible = b

    End Sub

    ''' <summary>
    ''' 编码格式 列表的列定义
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum enumColDefCommon
        ''' <summary>
        ''' Column numbers passed to grd.Text; they start at 1, so column 1 is the part name and
        ''' column 2 the hidden part id.
        ''' </summary>
        eName = 1
        ePartId = 2
    End Enum

    ''' <summary>
    ''' 测试值 列表的列定义
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum enumColDefTestResult
        ''' <summary>
        ''' Column numbers for grdContent and grdContentOnPageDecoder: column 1 holds the part name
        ''' and column 2 the test or decoded value.
        ''' </summary>
        eName = 1
        eVal = 2
    End Enum

    ''' <summary>
    ''' 构建编码格式 测试值 列表的列定义
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateGridColDef()
        ' grd has an editable name column and a part-id column of width 0, so the id travels with
        ' its row when rows are moved but is never shown.
        Dim g = grd
        g.ClearCols()
        g.AddCol(hd.sug("59520", "含义59520"), 230,
                 Ocx11.MyGrid.CESEnum_GridColEditStyle.eTextBox, Ocx11.MyGrid.CESEnum_GridColDataType.eString,
                 DataGridViewContentAlignment.MiddleCenter, -1,
                 DataGridViewColumnSortMode.Automatic, False, True, False, "",
                 DataGridViewImageCellLayout.Normal, False, 0)
        g.AddCol("partId", 0,
                 Ocx11.MyGrid.CESEnum_GridColEditStyle.eReadOnly, Ocx11.MyGrid.CESEnum_GridColDataType.eString,
                 DataGridViewContentAlignment.MiddleCenter, -1,
                 DataGridViewColumnSortMode.Automatic, False, True, False, "",
                 DataGridViewImageCellLayout.Normal, False, 0)
        ' Each grid starts with one blank row, matching the minimum part count of 1 that GetVaild
        ' enforces.
        g.RowCount = 1
        g.SetRow(0, {"", 0})
        g = Nothing

        ' In the test grid only the value column can be edited; the names are copied in from grd
        ' by grd_CellEndEdit and ShowData.
        Dim grdVal = grdContent
        grdVal.ClearCols()
        grdVal.AddCol(hd.sug("59520", "含义59520"), 120,
                      Ocx11.MyGrid.CESEnum_GridColEditStyle.eReadOnly, Ocx11.MyGrid.CESEnum_GridColDataType.eString,
                      DataGridViewContentAlignment.MiddleCenter, -1,
                      DataGridViewColumnSortMode.Automatic, False, True, False, "",
                      DataGridViewImageCellLayout.Normal, False, 0)
        grdVal.AddCol(hd.sug("59521", "测试值59521"), 200,
                      Ocx11.MyGrid.CESEnum_GridColEditStyle.eTextBox, Ocx11.MyGrid.CESEnum_GridColDataType.eString,
                      DataGridViewContentAlignment.MiddleCenter, -1,
                      DataGridViewColumnSortMode.Automatic, False, True, False, "",
                      DataGridViewImageCellLayout.Normal, False, 0)
        grdVal.RowCount = 1
        grdVal.SetRow(0, {"", ""})
        grdVal = Nothing

        ' Both decode-grid columns are read-only, because DecoderPart fills the values from the
        ' decoded text.
        Dim grdValRet = grdContentOnPageDecoder
        grdValRet.ClearCols()
        grdValRet.AddCol(hd.sug("R59520", "含义"), 120,
                         Ocx11.MyGrid.CESEnum_GridColEditStyle.eReadOnly, Ocx11.MyGrid.CESEnum_GridColDataType.eString,
                         DataGridViewContentAlignment.MiddleCenter, -1,
                         DataGridViewColumnSortMode.Automatic, False, True, False, "",
                         DataGridViewImageCellLayout.Normal, False, 0)
        grdValRet.AddCol(hd.sug("R59522", "解析值"), 200,
                         Ocx11.MyGrid.CESEnum_GridColEditStyle.eReadOnly, Ocx11.MyGrid.CESEnum_GridColDataType.eString,
                         DataGridViewContentAlignment.MiddleCenter, -1,
                         DataGridViewColumnSortMode.Automatic, False, True, False, "",
                         DataGridViewImageCellLayout.Normal, False, 0)
        grdValRet.RowCount = 1
        grdValRet.SetRow(0, {"", ""})
        grdValRet = Nothing

    End Sub

    Private Sub frmAdm_Std2dBarcode_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' Connect must run before GetOne below and before Save in btnOk_Click, since both use
            ' this repository.
            mRepo.Connect(gx.shy, "", "")

            CreateGridColDef()

            ' The ids are not in display order: Code 39 Extended carries 8 while ITF and EAN-13
            ' carry 6 and 7, so CodeType stores the id, not the list position.
            cboCodeType.SetItems({1, 2, 3, 4, 5, 8, 6, 7},
                                   {"QR Code", "PDF-417", "DM (Data Matrix)", "Code 128",
                                   "Code 39", "Code 39 Extended", "ITF", "Ean 13"},
                                   1)

            cboErrorCorrectionLevel.SetItems({1, 2, 3, 4},
                                             {hd.sug("R59543", "高(可遮30%)"),
                                             hd.sug("R59544", "中等(可遮25%)"),
                                             hd.sug("R59545", "低(可遮15%)"),
                                             hd.sug("R59546", "最低(可遮7%)")},
                                             1)
            ' For an Integer, comparing with Nothing is the same as comparing with 0, so a new
            ' item leaves the freshly built mItem untouched.
            If mnItemId = Nothing Then
                Exit Sub
            Else
                mItem = mRepo.GetOne(mnItemId)
                ' When the stored item cannot be read, OK is disabled and an empty entity is put
                ' back so that later handlers never dereference Nothing.
                If mItem Is Nothing Then
                    cmdOk.Enabled = False
                    ErrorControl.EchoError(mRepo, 0)
                    mItem = New ESStd2dBarCode
                    Exit Sub
                End If
                ShowData()
            End If
        Catch ex As Exception
            cmdOk.Enabled = False
            ErrorControl.EchoError(-1, ex.Message, ex.Source, True, 0)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' 显示模型中的内容
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ShowData()
        With mItem
            txtName.Text = .Name
            cboCodeType.ItemData = .CodeType
            txtPartNum.Text = .PartNum
            ' The separator is shown through MakeSplitCharsDesc, while MakeContent and DecoderPart
            ' turn the typed text into the actual separator through MakeSplitCharsSpec.
            txtSplitChars.Text = .MakeSplitCharsDesc


            ' A logo that fails to load is ignored by the empty Catch, which then also leaves
            ' chkLogo and the saved logo name and path unset.
            If .HasLogo Then
                Try
                    picLogo.LoadAsync(.LogoPath)
                    chkLogo.Checked = .HasLogo
                    mLogoName = .LogoName
                    mLogoPath = .LogoPath
                Catch ex As Exception
                End Try
            End If

            ' All three grids are resized to PartNum before filling, so row i holds the same part
            ' in each of them; the test and decode values start empty.
            grd.RowCount = .PartNum
            grdContent.RowCount = .PartNum
            grdContentOnPageDecoder.RowCount = .PartNum
            For i = 0 To .PartNum - 1
                Dim part = .Getpart(i)
                grd.SetRow(i, {part.PartName, part.PartId})
                grdContent.SetRow(i, {part.PartName})
                grdContentOnPageDecoder.SetRow(i, {part.PartName})
            Next

            chkOtherCanChange.Checked = .OtherCanDesign
            ' The box ends up checked only when it is enabled and the item is not a pure barcode;
            ' this reads the Enabled state that cboCodeType_SelectedIndexChanged sets for each
            ' code type.
            chkPureBarcode.Checked = If(Not chkPureBarcode.Enabled OrElse .PureBarcode, False, True)
            ' TextStyle has the form root/font with fontName and fontSize attributes, as built by
            ' SetEntity; Arial and 9 are passed to getNodeAttr for missing attributes.
            If Not String.IsNullOrEmpty(.TextStyle) Then
                ' Setting the resolver to Nothing stops LoadXml from resolving any external
                ' resources the stored XML may reference.
                objXml.XmlResolver = Nothing
                objXml.LoadXml(.TextStyle)
                Dim elmFont As XmlElement = objXml.SelectSingleNode("root/font")
                txtFontName.Text = PubFunc.getNodeAttr(elmFont, "fontName", "Arial")
                FontSize.Value = PubFunc.getNodeAttr(elmFont, "fontSize", 9)
            End If
            cboErrorCorrectionLevel.ItemData = .ErrorCorrectionLevel
            chkProtectiveStrip.Checked = .ProtectiveStrip

            ' Built-in items lock name, type and class, remove the encoder and decoder tabs and
            ' collapse the part grid, leaving only the mobile server URL field to edit.
            If mItem.BuiltIn Then
                txtName.Enabled = False
                cboCodeType.Enabled = False
                txtClass.Enabled = False
                btnSelectStdClass.Enabled = False
                chkOtherCanChange.Visible = False
                tabCtrlMain.TabPages.Remove(PageDecoder)
                tabCtrlMain.TabPages.Remove(PageEncoder)
                sptMain.Panel1Collapsed = True
                sptLogo.Panel2Collapsed = True
                lblWebUrl.Visible = True
                txtWebUrl.Visible = True
                txtWebUrl.WaterMark = hd.sug(59551, "请输入移动端服务器地址")
                txtWebUrl.Text = mItem.WebUrl
            End If

        End With
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        Try
            ' Order matters: validation reads the controls, SetEntity copies them into mItem, and
            ' the dialog closes only after Save succeeds, so a failed save keeps the form open
            ' with the input intact.
            If Not GetVaild() Then
                Exit Sub
            End If
            SetEntity()
            If Not mRepo.Save(mItem) Then
                ErrorControl.EchoError(mRepo, 0)
                Exit Sub
            End If
            DialogResult = Windows.Forms.DialogResult.OK
            Close()
        Catch ex As Exception
            ErrorControl.EchoError(-1, ex.Message, ex.Source, True, 0)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' 有效性检查
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetVaild() As Boolean
        '有效性检查

        '模型名称不能为空
        If PubFunc.ClearSpecChar(txtName.Text) = "" Then
            txtName.Focus()
            ErrorControl.EchoMsg(hd.sug("R54341"))
            Return False
        End If

        '项数必填
        If Not IsNumeric(txtPartNum.Text) Then
            tabCtrlMain.SelectedIndex = 0
            txtPartNum.Focus()
            ErrorControl.EchoMsg(hd.sug("59523", "请输入项数59523"))
            Return False
        End If

        '项数是1以上
        If txtPartNum.Text < 1 Then
            tabCtrlMain.SelectedIndex = 0
            txtPartNum.Focus()
            ErrorControl.EchoMsg(hd.sug("59524", "项数需要输入正整数，请重新输入。59524"))
            Return False
        End If

        '项数大于1，分隔符必填
        If txtPartNum.Text > 1 AndAlso txtSplitChars.Text = "" Then
            tabCtrlMain.SelectedIndex = 0
            txtSplitChars.Focus()
            ErrorControl.EchoMsg(hd.sug("59525", "项数超过 1 项时，请输入分隔符。59525"))
            Return False
        End If

        If Not GetVaildImage() Then
            Return False
        End If

        ' Built-in items skip the part-name checks, since ShowData collapses the part grid for
        ' them.
        If mItem.BuiltIn Then
            Return True
        End If

        ' partNames accumulates the names seen so far as a comma list; for rows "A", "B", "A", row
        ' 3 fails because ItemExists finds "A" already in "A,B".
        Dim partNames As String = "", partName As String
        For i As Integer = 0 To txtPartNum.Text - 1
            partName = grd.Text(i, enumColDefCommon.eName)
            If PubFunc.ClearSpecChar(partName) = "" Then
                tabCtrlMain.SelectedIndex = 0
                ErrorControl.EchoMsg(ErrorControl.GetErrMsg(hd.sug("59526", "请输入第 @ 行的含义。59526"), (i + 1)))
                Return False

            ElseIf PubFunc.ItemExists(partName, partNames, ",") Then
                tabCtrlMain.SelectedIndex = 0
                ErrorControl.EchoMsg(ErrorControl.GetErrMsg(hd.sug("59527", "第 @ 行的含义 @ 重复了，请重新输入。59527"), (i + 1), partName))
                Return False
            End If
            PubFunc.AppItemToList(partName, partNames, ",", False)
        Next

        Return True
    End Function

    ''' <summary>
    ''' 把entity从界面上更新
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetEntity()
        With mItem
            ' A CreUid of 0 marks a record that has never been saved, so the creator is stamped
            ' once and the updater on every save.
            If .CreUid = 0 Then
                .CreUid = gx.shy.loginInfo.userId
                .CreUName = gx.shy.loginInfo.userName
            End If
            .UpdUid = gx.shy.loginInfo.userId
            .UpdUName = gx.shy.loginInfo.userName

            .OtherCanDesign = chkOtherCanChange.Checked
            .Name = PubFunc.ClearSpecChar(txtName.Text)
            .CodeType = cboCodeType.ItemData
            .PartNum = txtPartNum.Text
            .SplitChars = txtSplitChars.Text
            ' The part count is set on the entity before SetPart fills indexes 0 to count-1 below.
            .SetPartNumber(txtPartNum.Text)
            .ClassId = mnClassId

            .LogoName = IIf(chkLogo.Checked, mLogoName, String.Empty)
            .LogoPath = IIf(chkLogo.Checked, mLogoPath, String.Empty)
            ' Each part takes its position i as No and keeps the hidden PartId from its grid row,
            ' so rows moved up or down are saved in their new order with their ids unchanged.
            For i As Integer = 0 To txtPartNum.Text - 1
                Dim part As New CESType_2dBarCodePart
                With part

                    .No = i
                    .PartId = grd.Text(i, enumColDefCommon.ePartId)
                    .PartName = PubFunc.ClearSpecChar(grd.Text(i, enumColDefCommon.eName))
                End With
                .SetPart(part, i)
            Next

            ' PureBarcode is True only when the option is enabled and left unchecked; a disabled
            ' option always saves False, and then a text style is built.
            .PureBarcode = If(chkPureBarcode.Enabled = False OrElse chkPureBarcode.Checked = True, False, True)

            If .PureBarcode = True Then
                .TextStyle = String.Empty
            Else
                ' Builds the same root/font XML that ShowData reads back, using the current font
                ' name and size controls.
                objXml = New XmlDocument
                Dim elmRoot As XmlElement = objXml.CreateElement("root")
                objXml.AppendChild(elmRoot)
                Dim elmFont As XmlElement = objXml.CreateElement("font")
                elmRoot.AppendChild(elmFont)
                elmFont.SetAttribute("fontName", txtFontName.Text)
                elmFont.SetAttribute("fontSize", FontSize.Value)
                .TextStyle = objXml.OuterXml
            End If


            .ErrorCorrectionLevel = cboErrorCorrectionLevel.ItemData
            .ProtectiveStrip = chkProtectiveStrip.Checked

            ' WebUrl is taken from the text box for every item, though ShowData only shows that
            ' box for built-in items.
            .WebUrl = txtWebUrl.Text
        End With
    End Sub

    Private Sub btnUp_Click(sender As Object, e As EventArgs) Handles btnMoveUp.Click
        Try
            ' All three grids are moved together so that names, test values and decoded values
            ' stay on the same row index.
            grd.UpRow(-1)
            grdContent.UpRow(-1)
            grdContentOnPageDecoder.UpRow(-1)
        Catch ex As Exception
            ErrorControl.EchoError(-1, ex.Message, ex.Source, True, 0)
            Exit Sub
        End Try
    End Sub

    Private Sub btnDown_Click(sender As Object, e As EventArgs) Handles btnMoveDown.Click
        Try
            grd.DownRow(-1)
            grdContent.DownRow(-1)
            grdContentOnPageDecoder.DownRow(-1)

        Catch ex As Exception
            ErrorControl.EchoError(-1, ex.Message, ex.Source, True, 0)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' 更新上下移动按钮的状态
    ''' </summary>
    ''' <param name="g"></param>
    ''' <param name="bUp"></param>
    ''' <param name="bDown"></param>
    ''' <remarks></remarks>
    Private Sub RefreshOrerBtnState(g As Ocx11.MyGrid, bUp As Button, bDown As Button)
        ' With fewer than two rows or no selection both buttons are disabled; otherwise, for 3
        ' rows with row 2 selected, Up is enabled and Down is not.
        If g.Rows.Count <= 1 OrElse g.SelectedRows.Count <= 0 Then
            bUp.Enabled = False
            bDown.Enabled = False
        Else
            bUp.Enabled = g.SelectedRows(0).Index > 0
            bDown.Enabled = g.SelectedRows(0).Index < g.Rows.Count - 1
        End If
    End Sub

    Private Sub grd_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles grd.CellEndEdit
        ' The +1 turns the 0-based DataGridView column index into the 1-based numbering Text uses,
        ' so an edited name is copied into the name column of the other two grids.
        grdContent.text(e.RowIndex, e.ColumnIndex + 1) = grd.text(e.RowIndex, e.ColumnIndex + 1)
        grdContentOnPageDecoder.text(e.RowIndex, e.ColumnIndex + 1) = grd.text(e.RowIndex, e.ColumnIndex + 1)
    End Sub

    Private Sub grd_SelectionChanged(sender As Object, e As EventArgs) Handles grd.SelectionChanged
        RefreshOrerBtnState(grd, btnMoveUp, btnMoveDown)
        If grd.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        ' Keeps the same row selected in the other two grids whenever the selection in grd
        ' changes.
        grdContent.SelectedRow(grd.SelectedRows(0).Index)
        grdContentOnPageDecoder.SelectedRow(grd.SelectedRows(0).Index)
    End Sub

    Private Sub txtPartNum_Leave(sender As Object, e As EventArgs) Handles txtPartNum.Leave
        Try
            ' An empty box is left alone; non-numeric text throws in the comparison below and is
            ' reported by the Catch.
            If txtPartNum.Text.Length < 1 Then Exit Sub
            ' Zero or negative counts are reset to "1" and the method exits without resizing, so
            ' the grids keep their row count until the box is left again.
            If txtPartNum.Text < 1 Then
                txtPartNum.Text = 1
                Exit Sub
            End If
            ' Resizing all three grids from the same count keeps them aligned; rows added this way
            ' get a part id of "0" from the loop below.
            grd.RowCount = txtPartNum.Text
            grdContent.RowCount = grd.RowCount
            grdContentOnPageDecoder.RowCount = grd.RowCount
            RefreshOrerBtnState(grd, btnMoveUp, btnMoveDown)
            ' Guards against the loop running before CreateGridColDef has added the part-id
            ' column.
            If grd.ColumnCount < 2 Then Exit Sub
            For i As Integer = 0 To grd.RowCount - 1
                If Not IsNumeric(grd.Text(i, enumColDefCommon.ePartId)) Then
                    grd.Text(i, enumColDefCommon.ePartId) = "0"
                End If
            Next
        Catch ex As Exception
            ErrorControl.EchoError(ex, -1, "", 0)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' 生成二维码
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub btnEncode_Click(sender As Object, e As EventArgs) Handles btnEncode.Click
        Try
            If Not GetVaildImage() Then
                Exit Sub
            End If

            ' Encodes the joined text kept in txtContent, which MakeContent refreshes after each
            ' test-value edit.
            Dim strValue As String = txtContent.Text
            If String.IsNullOrEmpty(strValue) Then
                ErrorControl.EchoMsg(hd.sug("59528", "请先在表格中输入测试值。59528"))
                Exit Sub
            End If


            If cboCodeType.ItemData = CESEnum_CodeType.eITF Then    'ITF
                '生成ITF时，需要检查输入的测试值是否为偶数个数字。
                If Not IsNumeric(strValue) OrElse strValue.Length Mod 2 <> 0 Then
                    Dim strException As String = hd.sug("59533", "测试值必须为偶数个数字。")
                    ErrorControl.EchoMsg(strException)
                    Exit Sub
                End If
                'ITF编码时，需要检查输入值的长度大于5个字符。
                If strValue.Length < 6 Then
                    Dim strException As String = hd.sug("59534", "测试值长度应大于5位数。")
                    ErrorControl.EchoMsg(strException)
                    Exit Sub
                End If
            End If


            ' The text style comes from mItem.TextStyle, that is, the loaded item or the last
            ' SetEntity, not directly from the font controls.
            picEncodedBarCode.Image = mEdoc.Encode(strValue, cboCodeType.ItemData,
                                                   picEncodedBarCode.Width, picEncodedBarCode.Height,
                                                   chkLogo.Checked, mLogoPath, Not chkPureBarCode.Checked,
                                                   mItem.TextStyle, cboErrorCorrectionLevel.ItemData, chkProtectiveStrip.Checked)
        Catch ex As Exception
            ErrorControl.EchoError(ex, -1, "", 0)
        End Try
    End Sub

    ''' <summary>
    ''' 测试值拼接字符串
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function MakeContent() As String
        ' Joins the value column with the separator; for values "A" and "B" and a separator that
        ' becomes "|", the result is "A|B".
        Dim s = mItem.MakeSplitCharsSpec(txtSplitChars.Text),
            v As String = ""
        For i As Integer = 0 To grdContent.RowCount - 1
            ' IIf evaluates both branches, which is harmless here because at i = 0 v is still ""
            ' and the first value is chosen.
            v = IIf(i = 0, grdContent.Text(i, enumColDefTestResult.eVal), v & s & grdContent.Text(i, enumColDefTestResult.eVal))
        Next
        ' For ITF only, the joined text is cut to its first 80 characters before it is shown and
        ' returned.
        If cboCodeType.ItemData = CESEnum_CodeType.eITF AndAlso v.Length > 80 Then
            v = v.Substring(0, 80)
        End If
        txtContent.Text = v
        Return v
    End Function

    Private Sub grdContent_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles grdContent.CellEndEdit
        MakeContent()
    End Sub

    ''' <summary>
    ''' 保存二维码
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub btnEncoderSave_Click(sender As Object, e As EventArgs) Handles btnEncoderSave.Click
        Try
            ' Nothing is saved until an image has been encoded.
            If picEncodedBarCode.Image Is Nothing Then Exit Sub

            Dim filePath As String = String.Empty
            Using dlg As New SaveFileDialog
                dlg.DefaultExt = "png"
                dlg.Filter = "PNG Files (*.png)|*.png|SVG Files (*.svg)|*.svg|BMP Files (*.bmp)|*.bmp|TIFF Files (*.tif)|*.tif|JPG Files (*.jpg)|*.jpg|All Files (*.*)|*.*"
                If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                filePath = dlg.FileName
            End Using

            With picEncodedBarCode
                ' The chosen path, the content, the code type and the displayed size are all
                ' handed to saveBarcodeFile, which writes the file.
                mEdoc.saveBarcodeFile(.Image, txtContent.Text, cboCodeType.ItemData,
                                      picEncodedBarCode.Width, picEncodedBarCode.Height, filePath, Not chkPureBarcode.Checked)
            End With
        Catch ex As Exception
            ErrorControl.EchoError(ex, -1, "", 0)
        End Try
    End Sub

    ''' <summary>
    ''' 立即解析
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub btnDecodeOnEncoder_Click(sender As Object, e As EventArgs) Handles btnDecodeOnEncoder.Click
        Try
            ' Decodes the image just encoded, without going through a file, and switches to the
            ' decoder tab so the result is visible.
            If picEncodedBarCode.Image Is Nothing Then Exit Sub
            tabCtrlMain.SelectedTab = PageDecoder
            picBarcode.Image = picEncodedBarCode.Image
            DecoderPart(picEncodedBarCode.Image)
        Catch ex As Exception
            ErrorControl.EchoError(ex, -1, "", 0)
        End Try
    End Sub

    Private Sub btnSelectBarcodeImageFileForDecoding_Click(sender As Object, e As EventArgs) Handles btnSelectBarcodeImageFileForDecoding.Click
        Using dlg As New OpenFileDialog
            dlg.FileName = txtBarcodeImageFile.Text
            dlg.Multiselect = False
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            txtBarcodeImageFile.Text = dlg.FileName
        End Using
    End Sub

    ''' <summary>
    ''' Previews the chosen file as soon as the path names an existing file; nothing is decoded
    ''' until btnDecodeOnDecoder is clicked.
    ''' </summary>
    Private Sub txtBarcodeImageFile_TextChanged(sender As Object, e As EventArgs) Handles txtBarcodeImageFile.TextChanged
        Try
            Dim myFileName = txtBarcodeImageFile.Text
            If (File.Exists(myFileName) = True) Then
                picBarcode.LoadAsync(myFileName)
            End If
        Catch ex As Exception
            ErrorControl.EchoError(ex, -1, "", 0)
        End Try
    End Sub

    ''' <summary>
    ''' 从选择的文件进行解析
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub btnDecodeOnDecoder_Click(sender As Object, e As EventArgs) Handles btnDecodeOnDecoder.Click
        Try
            Dim myFileName = txtBarcodeImageFile.Text

            If (System.IO.File.Exists(myFileName) = False) Then
                ErrorControl.EchoMsg(ErrorControl.GetErrMsg(hd.sug("R59529", "未找到文件: @ "), myFileName))
                Exit Sub
            End If

            ' Using disposes the loaded bitmap as soon as decoding finishes, so the image file is
            ' not held open.
            Using bitMap As Bitmap = Bitmap.FromFile(myFileName)
                DecoderPart(bitMap)
            End Using

        Catch ex As Exception
            ErrorControl.EchoError(ex, -1, "", 0)
        End Try
    End Sub

    ''' <summary>
    ''' 检查二维码图片，解析出数据后设置grdContentOnPageDecoder中的Text值
    ''' </summary>
    ''' <param name="bitMap"></param>
    ''' <remarks></remarks>
    Private Sub DecoderPart(bitMap As Bitmap)

        ' Cleared first so a failed decode does not leave the previous content showing; the type
        ' text and grid values are not cleared.
        txtDecoderContent.Text = ""

        Dim barcodeReaderResult As String = mEdoc.Decode(bitMap)

        If String.IsNullOrEmpty(barcodeReaderResult) Then
            Exit Sub
        End If

        ' Runs only after a non-empty decode, and updates the type, content and extended-result
        ' button from mEdoc's last result.
        ReloadResult()

        ' Split uses the same separator as MakeContent; only min(rows, pieces) values are written,
        ' so "A|B|C" into 2 rows fills A and B and drops C.
        Dim arr = Split(barcodeReaderResult, mItem.MakeSplitCharsSpec(txtSplitChars.Text))
        Dim nLen As Integer = Math.Min(grdContentOnPageDecoder.RowCount, arr.Length)
        If nLen < 1 Then Exit Sub
        For i As Integer = 0 To nLen - 1
            grdContentOnPageDecoder.text(i, enumColDefTestResult.eVal) = arr(i)
        Next
    End Sub

    ''' <summary>
    ''' 显示扩展解析结果
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub btnExtendedResult_Click(sender As Object, e As EventArgs) Handles btnExtendedResult.Click
        Try
            ' The extended form opens only when mEdoc still holds a parsed result from the last
            ' decode.
            Dim parsedResult = mEdoc.LastParsedResult()
            If parsedResult Is Nothing Then Exit Sub

            Using frm As New frmAdm_ExtendedResultForm
                frm.Result = parsedResult
                frm.ShowDialog(Me)
            End Using

        Catch ex As Exception
            ErrorControl.EchoError(ex, -1, "", 0)
        End Try
    End Sub

    Private Sub btnSelectStdClass_Click(sender As Object, e As EventArgs) Handles btnSelectStdClass.Click
        Try
            Dim mbAddNew As Boolean = False             '是否有新增的分类
            ' When has returns True, mnClassId and mstrClassFullName hold the newly chosen class,
            ' which SetEntity later stores as ClassId.
            If CMControl.has(CESEnum_StdType.e2dBarcode, mnClassId, mstrClassFullName, "", True, mbAddNew) Then
                txtClass.Text = mstrClassFullName
            End If
            If mbAddNew Then mbAddNewClass = True
        Catch ex As Exception
            ErrorControl.EchoError(ex, -1, "", 0)
            Exit Sub
        End Try
    End Sub

    Private Sub btnSelFile_Click(sender As Object, e As EventArgs) Handles btnSelFile.Click
        ' The extension list is passed to SelectFileDlg, and the chosen path is then checked by
        ' IsForbiddonUploadFile.
        Dim ext As String = "ico,jpg,bmp,gif,jpeg,png,emf,wmf,jfif,dib,rle,bmz,gfa,emz,wmz,pcz,pct,pict,cdr,cgm,eps,wpg,pcd,pcx,mix,tif,tiff,fpx,*"
        Dim path As String = mLogoPath
        path = SelectFileDlg(ext, path)
        If String.IsNullOrEmpty(path) Then Return
        If IsForbiddonUploadFile(path) Then
            ErrorControl.EchoMsg("forbidden file")
            Return
        End If
        Try
            ' The logo path and name change only when LoadAsync does not throw; failures are
            ' ignored by the empty Catch and leave the previous logo in place.
            picLogo.LoadAsync(path)
            mLogoPath = path
            mLogoName = System.IO.Path.GetFileName(path)
        Catch ex As Exception
        End Try
    End Sub

    Private Function GetVaildImage() As Boolean
        ' A checked logo box with no chosen file blocks both saving and encoding, since GetVaild
        ' and btnEncode_Click both call this check.
        If chkLogo.Checked AndAlso String.IsNullOrEmpty(mLogoPath) Then
            tabCtrlMain.SelectedIndex = 0
            btnSelFile.Focus()
            ErrorControl.EchoMsg(hd.sug("R59532", "请先选择图标文件。59532"))
            Return False
        End If
        Return True
    End Function

    Private Sub btnInsertSymbol_Click(sender As Object, e As EventArgs) Handles btnInsertSymbol.Click
        Dim symbolName As String = ""
        Dim sp As New frmPub_SelSymbol
        If sp.ShowAndReturn(symbolName) = DialogResult.OK Then
            ' The symbol is appended in braces to the separator text, which MakeSplitCharsSpec
            ' then reads when joining and splitting.
            txtSplitChars.Text &= "{" & symbolName & "}"
        End If
    End Sub

    Private Sub chkPureBarcode_CheckedChanged(sender As Object, e As EventArgs) Handles chkPureBarcode.CheckedChanged
        ' Font choice is only possible while the box is checked, the state that SetEntity saves as
        ' not a pure barcode.
        grpTextStyle.Enabled = chkPureBarcode.Checked
    End Sub

    Private Sub btnSelFont_Click(sender As Object, e As EventArgs) Handles btnSelFont.Click
        Dim dfont As New System.Drawing.Text.InstalledFontCollection
        Dim dict As New Dictionary(Of String, String)
        ' Keying the dictionary by family name drops duplicate names before the list is shown.
        For Each ff As FontFamily In dfont.Families
            dict(ff.Name) = ff.Name
        Next

        Dim font As String = ""
        Dim dlg As New frmPub_ComboToGrid
        If dlg.ShowAndReturn(hd.sug("62809", "选择字体"), hd.sug("62810", "字体名称"), dict, font) = DialogResult.OK Then
            txtFontName.Text = font
        End If
    End Sub

    ''' <summary>
    ''' 根据码制显示内容
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub cboCodeType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboCodeType.SelectedIndexChanged
        '只有选择QR码时才允许加入logo图标
        sptLogo.Panel1Collapsed = Not (cboCodeType.ItemData = CESEnum_CodeType.eQRCode)
        ' The logo can only be used with QR Code, so it is unchecked when another type is chosen.
        If Not (cboCodeType.ItemData = CESEnum_CodeType.eQRCode) AndAlso chkLogo.Checked Then
            chkLogo.Checked = False
        End If
        '设置分隔符默认值,Code 39 及 Code 39 Extended 默认是“-”
        If cboCodeType.ItemData = CESEnum_CodeType.eCode39 OrElse cboCodeType.ItemData = CESEnum_CodeType.eCode39Extended Then
            ' Only the default separators are swapped: "|" becomes "-" for the Code 39 types and
            ' back otherwise, while any other separator is left unchanged.
            If txtSplitChars.Text = "|" Then
                txtSplitChars.Text = "-"
            End If
        Else
            If txtSplitChars.Text = "-" Then
                txtSplitChars.Text = "|"
            End If
        End If

        If cboCodeType.ItemData = CESEnum_CodeType.eITF Then
            sptMain.Panel1Collapsed = True
            ' ITF is limited to one part and its part grid is hidden; setting the text does not
            ' resize the grids, since only txtPartNum_Leave does that.
            txtPartNum.Text = 1
        Else
            sptMain.Panel1Collapsed = False
        End If

        ' The pure-barcode option exists only for the linear types Code 128, Code 39, Code 39
        ' Extended, ITF and EAN-13, and is unchecked whenever it becomes disabled.
        chkPureBarcode.Enabled = (cboCodeType.ItemData = CESEnum_CodeType.eCode128 OrElse cboCodeType.ItemData = CESEnum_CodeType.eCode39 OrElse
                                  cboCodeType.ItemData = CESEnum_CodeType.eITF OrElse cboCodeType.ItemData = CESEnum_CodeType.eEan13 OrElse
                                  cboCodeType.ItemData = CESEnum_CodeType.eCode39Extended)

        If Not chkPureBarcode.Enabled Then
            chkPureBarcode.Checked = False
        End If

        ' Error-correction level applies only to QR Code, and the protective strip only to EAN-13,
        ' which is also unchecked when disabled.
        cboErrorCorrectionLevel.Enabled = (cboCodeType.ItemData = CESEnum_CodeType.eQRCode)
        chkProtectiveStrip.Enabled = (cboCodeType.ItemData = CESEnum_CodeType.eEan13)

        If Not chkProtectiveStrip.Enabled Then
            chkProtectiveStrip.Checked = False
        End If
    End Sub

    Private Sub chkLogo_CheckedChanged(sender As Object, e As EventArgs) Handles chkLogo.CheckedChanged
        btnSelFile.Enabled = chkLogo.Checked
    End Sub

End Class
