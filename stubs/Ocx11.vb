' Stand-in for the Ocx11 control library: the grid, tree, combo box and group box the forms use,
' built on the WinForms controls.
Namespace Ocx11

    Public Class GridConst
        Public Const cstColWidthPopButton As Integer = 40
    End Class

    Public Class BtnPopupEventArgs
        Inherits EventArgs
        Public Property RowIndex As Integer
        Public Property ColumnIndex As Integer
    End Class

    Public Class CboItem
        Public Property Text As String
        Public Property Id As Object

        Public Sub New(text As String, Optional id As Object = Nothing)
            Me.Text = text
            Me.Id = id
        End Sub

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    ''' <summary>A drop-down list whose items carry ids: SetItems fills it, ItemData is the selected item's id.</summary>
    Public Class MyNoEditCbo
        Inherits ComboBox

        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
        End Sub

        Public Sub SetItems(ids As Object, texts As Object, selectedId As Object)
            Items.Clear()
            Dim idArr = DirectCast(ids, Array), txtArr = DirectCast(texts, Array)
            For i As Integer = 0 To idArr.Length - 1
                Items.Add(New CboItem(CStr(txtArr.GetValue(i)), idArr.GetValue(i)))
            Next
            ItemData = selectedId
        End Sub

        Public Sub Clear()
            Items.Clear()
        End Sub

        Public Property UseSelectable As Boolean = True

        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public Property ItemData As Object
            Get
                Dim it = TryCast(SelectedItem, CboItem)
                Return If(it Is Nothing, Nothing, it.Id)
            End Get
            Set(value As Object)
                If value Is Nothing Then Return
                For i As Integer = 0 To Items.Count - 1
                    Dim it = TryCast(Items(i), CboItem)
                    If it IsNot Nothing AndAlso Object.Equals(CStr(it.Id), CStr(value)) Then
                        SelectedIndex = i
                        Return
                    End If
                Next
            End Set
        End Property
    End Class

    Public Class MyGroupBox
        Inherits GroupBox

        Public Sub New()
        End Sub

        ''' <summary>As the designer makes it: the box joins the form's components.</summary>
        Public Sub New(container As System.ComponentModel.IContainer)
            container.Add(Me)
        End Sub
    End Class

    ''' <summary>A tree addressed by node keys.</summary>
    Public Class MyTree
        Inherits TreeView

        Public Function GetNode(key As String) As TreeNode
            Dim found = Nodes.Find(key, True)
            Return If(found.Length > 0, found(0), Nothing)
        End Function

        ''' <summary>Adds a node under the node keyed parentKey (the root when empty).</summary>
        Public Function AddNode(key As String, text As String, parentKey As String, imageKey As String, selectedImageKey As String,
                                expand As Boolean, bold As Boolean, checked As Boolean, tag As Object, index As Integer) As TreeNode
            Dim owner As TreeNodeCollection = Nodes
            If Not String.IsNullOrEmpty(parentKey) Then
                Dim p = GetNode(parentKey)
                If p IsNot Nothing Then owner = p.Nodes
            End If
            Dim n As New TreeNode(text) With {.Name = key, .ImageKey = imageKey, .SelectedImageKey = If(selectedImageKey = "", imageKey, selectedImageKey), .Tag = tag, .Checked = checked}
            If index >= 0 AndAlso index <= owner.Count Then owner.Insert(index, n) Else owner.Add(n)
            If bold Then n.NodeFont = New Font(Font, FontStyle.Bold)
            If expand Then n.Expand()
            Return n
        End Function
    End Class

    ''' <summary>A text cell drawn with a "..." button at its right; the button raises the grid's popup.</summary>
    Public Class DataGridViewPopButtonCell
        Inherits DataGridViewTextBoxCell

        Protected Overrides Sub Paint(graphics As Graphics, clipBounds As Rectangle, cellBounds As Rectangle, rowIndex As Integer, cellState As DataGridViewElementStates,
                                      value As Object, formattedValue As Object, errorText As String, cellStyle As DataGridViewCellStyle,
                                      advancedBorderStyle As DataGridViewAdvancedBorderStyle, paintParts As DataGridViewPaintParts)
            MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
            Dim b = ButtonBounds(cellBounds)
            ControlPaint.DrawButton(graphics, b, ButtonState.Normal)
            TextRenderer.DrawText(graphics, "...", cellStyle.Font, b, SystemColors.ControlText)
        End Sub

        Friend Shared Function ButtonBounds(cellBounds As Rectangle) As Rectangle
            Dim w = Math.Min(20, cellBounds.Width)
            Return New Rectangle(cellBounds.Right - w - 1, cellBounds.Top + 1, w, cellBounds.Height - 3)
        End Function
    End Class

    Public Class DataGridViewPopButtonColumn
        Inherits DataGridViewColumn

        Public Sub New()
            MyBase.New(New DataGridViewPopButtonCell())
            SortMode = DataGridViewColumnSortMode.NotSortable
            ' The text changes through the button, Delete and paste only.
            [ReadOnly] = True
        End Sub
    End Class

    ''' <summary>
    ''' Cell access by row and data column (from 1) as methods. They sit on this base because a VB
    ''' class cannot declare both these methods and the Text(row, col) property of MyGrid.
    ''' </summary>
    Public Class MyGridAccessorBase
        Inherits DataGridView

        Friend m_ChkMultiSelect As Boolean

        ''' <summary>The DataGridView column of data column n (from 1): n with the check column, else n - 1.</summary>
        Public Function DataColumn(n As Integer) As Integer
            Return If(m_ChkMultiSelect, n, n - 1)
        End Function

        Public Function get_Text(row As Integer, col As Integer) As String
            Dim v = Rows(row).Cells(DataColumn(col)).Value
            Return If(v Is Nothing OrElse IsDBNull(v), "", CStr(v))
        End Function

        Public Sub set_Text(row As Integer, col As Integer, value As String)
            WriteCell(row, DataColumn(col), value)
        End Sub

        ''' <summary>Writes a cell; an editor open on it (EditOnEnter) shows the new value, so ending the edit keeps it.</summary>
        Friend Sub WriteCell(row As Integer, col As Integer, value As Object)
            Rows(row).Cells(col).Value = value
            Dim box = TryCast(EditingControl, TextBox)
            If box IsNot Nothing AndAlso CurrentCellAddress = New Point(col, row) Then box.Text = If(value Is Nothing, "", value.ToString())
        End Sub

        Public Function get_Checked(row As Integer) As Boolean
            If Not m_ChkMultiSelect Then Return False
            Dim v = Rows(row).Cells(0).Value
            Return v IsNot Nothing AndAlso Not IsDBNull(v) AndAlso CBool(v)
        End Function

        Public Sub set_Checked(row As Integer, value As Boolean)
            If m_ChkMultiSelect Then Rows(row).Cells(0).Value = value
        End Sub
    End Class

    ''' <summary>
    ''' A DataGridView with an optional check column (column 0, ChkMultiSelect), data columns added
    ''' by AddCol and a last filler column; pop-button columns raise popup, Delete on them raises
    ''' popClear and a paste into them (CanPaste2Popup) raises AfterPopPaste.
    ''' </summary>
    Public Class MyGrid
        Inherits MyGridAccessorBase

        Public Enum CESEnum_GridColEditStyle
            eReadOnly = 0
            eTextBox = 1
            enumtext = 2
            ePopButton = 4
        End Enum

        Public Enum CESEnum_GridColDataType
            eString = 0
        End Enum

        Public Event popup As EventHandler(Of BtnPopupEventArgs)
        Public Event popClear(row As Integer, col As Integer)
        Public Event AfterPopPaste(row As Integer, col As Integer)

        Private Const FillerName As String = "__filler"
        Private Const CheckName As String = "__check"

        Public Sub New()
            AllowUserToAddRows = False
            Columns.Add(Filler())
        End Sub

        Public Property AutoSort As Boolean
        Public Property CanPaste2Popup As Boolean
        Public Property ClickCellToChecked As Boolean
        Public Property MultiSelectChecked As Boolean
        Public Property ValueIsIcon As Boolean
        Public Property Value As Object
        Public Property ImageValue As Object

        Public Property ChkMultiSelect As Boolean
            Get
                Return m_ChkMultiSelect
            End Get
            Set(value As Boolean)
                If value = m_ChkMultiSelect Then Return
                m_ChkMultiSelect = value
                If value Then
                    Columns.Insert(0, New DataGridViewCheckBoxColumn() With {.Name = CheckName, .HeaderText = "", .Width = 30})
                ElseIf Columns.Contains(CheckName) Then
                    Columns.Remove(CheckName)
                End If
            End Set
        End Property

        Private Shared Function Filler() As DataGridViewColumn
            Return New DataGridViewTextBoxColumn() With {.Name = FillerName, .HeaderText = "", .ReadOnly = True,
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill, .SortMode = DataGridViewColumnSortMode.NotSortable}
        End Function

        Public Overloads Property Text(row As Integer, col As Integer) As String
            Get
                Return get_Text(row, col)
            End Get
            Set(value As String)
                set_Text(row, col, value)
            End Set
        End Property

        Public ReadOnly Property CurrentRowIndex As Integer
            Get
                Return If(CurrentCell Is Nothing, -1, CurrentCell.RowIndex)
            End Get
        End Property

        Public Function RealColumnIndex(col As Integer) As Integer
            Return col
        End Function

        Public Sub ClearCols()
            Rows.Clear()
            Columns.Clear()
            If m_ChkMultiSelect Then Columns.Add(New DataGridViewCheckBoxColumn() With {.Name = CheckName, .HeaderText = "", .Width = 30})
            Columns.Add(Filler())
        End Sub

        Public Sub AddCol(header As String, width As Integer, editStyle As CESEnum_GridColEditStyle, dataType As CESEnum_GridColDataType,
                          alignment As DataGridViewContentAlignment, maxLength As Integer, sortMode As DataGridViewColumnSortMode,
                          frozen As Boolean, visible As Boolean, isKey As Boolean, format As String, imageLayout As DataGridViewImageCellLayout,
                          isImage As Boolean, decimals As Integer)
            Dim col As DataGridViewColumn
            If editStyle = CESEnum_GridColEditStyle.ePopButton Then
                col = New DataGridViewPopButtonColumn()
            Else
                col = New DataGridViewTextBoxColumn() With {.SortMode = If(AutoSort, sortMode, DataGridViewColumnSortMode.NotSortable)}
            End If
            col.Name = header
            col.HeaderText = header
            col.Width = Math.Max(width, col.MinimumWidth)
            col.Visible = visible AndAlso width > 0
            col.ReadOnly = (editStyle = CESEnum_GridColEditStyle.eReadOnly OrElse editStyle = CESEnum_GridColEditStyle.ePopButton)
            col.HeaderCell.Style.Alignment = alignment
            Columns.Insert(Columns.Count - 1, col)
        End Sub

        ''' <summary>Fills the data columns of a row from the first; adds rows up to it.</summary>
        Public Sub SetRow(row As Integer, values As Object())
            While RowCount <= row
                Rows.Add()
            End While
            For i As Integer = 0 To values.Length - 1
                WriteCell(row, DataColumn(i + 1), values(i))
            Next
        End Sub

        ''' <summary>The row last set by SelectedRow; Mono moves the current cell to row 0 when the handle is created.</summary>
        Private m_SelectedRow As Integer = -1

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            SelectedRow(m_SelectedRow)
        End Sub

        Public Sub SelectedRow(row As Integer)
            If row < 0 OrElse row >= RowCount Then Return
            m_SelectedRow = row
            ClearSelection()
            Rows(row).Selected = True
            Dim c = Columns.Cast(Of DataGridViewColumn)().FirstOrDefault(Function(x) x.Visible)
            If c IsNot Nothing Then CurrentCell = Rows(row).Cells(c.Index)
        End Sub

        Public Sub UpRow(row As Integer)
            If row < 0 Then row = If(SelectedRows.Count > 0, SelectedRows(0).Index, CurrentRowIndex)
            If row <= 0 Then Return
            MoveRow(row, row - 1)
        End Sub

        Public Sub DownRow(row As Integer)
            If row < 0 Then row = If(SelectedRows.Count > 0, SelectedRows(0).Index, CurrentRowIndex)
            If row < 0 OrElse row >= RowCount - 1 Then Return
            MoveRow(row, row + 1)
        End Sub

        ''' <summary>
        ''' Moves a row and the selection with it. SelectionChanged is raised once the caller's
        ''' work is done, so that grids moved together in one handler stay in step.
        ''' </summary>
        Private Sub MoveRow(fromRow As Integer, toRow As Integer)
            Dim col = If(CurrentCell Is Nothing, 0, CurrentCell.ColumnIndex)
            m_Moving = True
            Try
                EndEdit()
                Dim a = Rows(fromRow), b = Rows(toRow)
                For c As Integer = 0 To ColumnCount - 1
                    Dim v = a.Cells(c).Value, t = a.Cells(c).Tag
                    a.Cells(c).Value = b.Cells(c).Value
                    a.Cells(c).Tag = b.Cells(c).Tag
                    b.Cells(c).Value = v
                    b.Cells(c).Tag = t
                Next
                Dim rt = a.Tag
                a.Tag = b.Tag
                b.Tag = rt
                SelectedRow(toRow)
                If Columns(col).Visible Then CurrentCell = Rows(toRow).Cells(col)
            Finally
                m_Moving = False
            End Try
            If IsHandleCreated Then BeginInvoke(New Action(AddressOf RaiseSelectionChanged)) Else RaiseSelectionChanged()
        End Sub

        Private m_Moving As Boolean

        Private Sub RaiseSelectionChanged()
            MyBase.OnSelectionChanged(EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnSelectionChanged(e As EventArgs)
            If Not m_Moving Then MyBase.OnSelectionChanged(e)
        End Sub

        ''' <summary>Shows a table: its columns become data columns.</summary>
        Public Sub SetDataSource(table As DataTable, keyFields As String, unionFields As String, sortOrder As SortOrder,
                                 a5 As Object, autoCols As Boolean, a7 As Object)
            ClearCols()
            For Each c As DataColumn In table.Columns
                AddCol(c.ColumnName, 100, CESEnum_GridColEditStyle.eReadOnly, CESEnum_GridColDataType.eString, DataGridViewContentAlignment.MiddleLeft,
                       -1, DataGridViewColumnSortMode.Automatic, False, True, False, c.Caption, DataGridViewImageCellLayout.Normal, False, 0)
            Next
            For Each r As DataRow In table.Rows
                SetRow(RowCount, r.ItemArray)
            Next
        End Sub

        Private Function IsPopCell(row As Integer, col As Integer) As Boolean
            Return row >= 0 AndAlso col >= 0 AndAlso TypeOf Columns(col) Is DataGridViewPopButtonColumn
        End Function

        Protected Overrides Sub OnCellMouseClick(e As DataGridViewCellMouseEventArgs)
            MyBase.OnCellMouseClick(e)
            If Not IsPopCell(e.RowIndex, e.ColumnIndex) Then Return
            Dim cell = GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, False)
            Dim b = DataGridViewPopButtonCell.ButtonBounds(New Rectangle(0, 0, cell.Width, cell.Height))
            If b.Contains(e.Location) Then RaisePopup(e.RowIndex, e.ColumnIndex)
        End Sub

        Public Sub RaisePopup(row As Integer, col As Integer)
            CurrentCell = Rows(row).Cells(col)
            RaiseEvent popup(Me, New BtnPopupEventArgs With {.RowIndex = row, .ColumnIndex = col})
        End Sub

        Protected Overrides Function ProcessDataGridViewKey(e As KeyEventArgs) As Boolean
            If CurrentCell IsNot Nothing AndAlso IsPopCell(CurrentCell.RowIndex, CurrentCell.ColumnIndex) Then
                Dim r = CurrentCell.RowIndex, c = CurrentCell.ColumnIndex
                If e.KeyCode = Keys.Delete Then
                    ClearPop(r, c)
                    Return True
                ElseIf e.KeyData = (Keys.Control Or Keys.V) AndAlso CanPaste2Popup AndAlso Clipboard.ContainsText() Then
                    PastePop(r, c, Clipboard.GetText())
                    Return True
                End If
            End If
            Return MyBase.ProcessDataGridViewKey(e)
        End Function

        ''' <summary>Delete on a pop-button cell: makes it current and raises popClear.</summary>
        Public Sub ClearPop(row As Integer, col As Integer)
            CurrentCell = Rows(row).Cells(col)
            RaiseEvent popClear(row, col)
        End Sub

        ''' <summary>Writes pasted text into a pop-button cell and raises AfterPopPaste.</summary>
        Public Sub PastePop(row As Integer, col As Integer, text As String)
            Rows(row).Cells(col).Value = text.TrimEnd(ControlChars.Cr, ControlChars.Lf)
            RaiseEvent AfterPopPaste(row, col)
        End Sub
    End Class
End Namespace
