''' <summary>Picks one item of a list shown as a one-column grid; OK (or a double-click) hands back its key.</summary>
Public Class frmPub_ComboToGrid
    Inherits BaseDialogForm

    Friend WithEvents grdItems As New DataGridView With {.Name = "grdItems", .Location = New Point(12, 12), .Size = New Size(300, 300), .ReadOnly = True,
        .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .MultiSelect = False, .RowHeadersVisible = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
        .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom}
    Friend WithEvents cmdOk As New Button With {.Name = "cmdOk", .Text = "确定", .Location = New Point(156, 322), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
    Friend WithEvents cmdCancel As New Button With {.Name = "cmdCancel", .Text = "取消", .Location = New Point(237, 322), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .DialogResult = DialogResult.Cancel}

    Public Sub New()
        ClientSize = New Size(324, 357)
        Controls.AddRange({grdItems, cmdOk, cmdCancel})
        CancelButton = cmdCancel
        Resizable = True
    End Sub

    ''' <summary>Shows the items' texts (the dictionary's values) in order; the row of the given key starts selected.</summary>
    Public Function ShowAndReturn(title As String, columnTitle As String, items As Dictionary(Of String, String), ByRef selected As String) As DialogResult
        Text = title
        grdItems.Columns.Clear()
        grdItems.Columns.Add("colText", columnTitle)
        ' Rows are sorted by text, ignoring case under the current culture, and each row's Tag
        ' keeps the item's key.
        For Each kv In items.OrderBy(Function(x) x.Value, StringComparer.CurrentCultureIgnoreCase)
            Dim i = grdItems.Rows.Add(kv.Value)
            grdItems.Rows(i).Tag = kv.Key
        Next
        Dim current = selected
        ' The row whose key equals selected starts current; when none matches, the grid keeps its
        ' default current row.
        Dim pre = grdItems.Rows.Cast(Of DataGridViewRow)().FirstOrDefault(Function(r) CStr(r.Tag) = current)
        If pre IsNot Nothing Then grdItems.CurrentCell = pre.Cells(0)
        Dim ret = ShowDialog()
        ' Only OK writes selected, with the key of the current row; Cancel leaves it as passed.
        If ret = DialogResult.OK Then selected = CStr(grdItems.CurrentRow.Tag)
        Return ret
    End Function

    ''' <summary>
    ''' Both the OK button and a double-click on a cell land here; the dialog closes only when a row
    ''' is current.
    ''' </summary>
    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click, grdItems.CellDoubleClick
        If grdItems.CurrentRow Is Nothing Then Return
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
