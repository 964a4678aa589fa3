''' <summary>
''' Batch add of a compound view's result fields: a table and its fields to tick (those already
''' used in the table's column are not offered). OK hands back "Table.Field@baseType" items joined
''' by "," and the table whose column they go into.
''' </summary>
Public Class frmDgn_SelectViewFldUnion
    Inherits BaseDialogForm

    Friend WithEvents cboTable As New ComboBox With {.Name = "cboTable", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(12, 12), .Size = New Size(260, 23), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}
    Friend WithEvents lstFields As New CheckedListBox With {.Name = "lstFields", .CheckOnClick = True, .IntegralHeight = False, .Location = New Point(12, 44), .Size = New Size(260, 260), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom}
    Friend WithEvents cmdOk As New Button With {.Name = "cmdOk", .Text = "确定", .Location = New Point(116, 314), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
    Friend WithEvents cmdCancel As New Button With {.Name = "cmdCancel", .Text = "取消", .Location = New Point(197, 314), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .DialogResult = DialogResult.Cancel}

    Private m_Tables As ESDBTables
    Private m_Used As Dictionary(Of String, String)
    Private m_DataType As Enum_ExpDataType

    Public Sub New()
        ClientSize = New Size(284, 349)
        Controls.AddRange({cboTable, lstFields, cmdOk, cmdCancel})
        CancelButton = cmdCancel
        Resizable = True
        Text = Lang.Sug("R37059", "批量添加结果数据")
    End Sub

    ''' <summary>dataType other than Vary offers only the fields of that base type.</summary>
    Public Function ShowAndReturn(tables As String, dataType As Enum_ExpDataType, ByRef exps As String, ByRef fldName As String,
                                  used As Dictionary(Of String, String)) As DialogResult
        m_Tables = GetDBTables(New CESType_FilterTable With {.dtNames = tables}, True, False)
        ' m_Used and m_DataType are set before cboTable is filled, because selecting index 0
        ' raises cboTable_SelectedIndexChanged, which reads them.
        m_Used = used
        m_DataType = dataType
        For Each t As ESDBTable In m_Tables
            cboTable.Items.Add(t.Name)
        Next
        If cboTable.Items.Count > 0 Then cboTable.SelectedIndex = 0
        Dim ret = ShowDialog()
        If ret = DialogResult.OK Then
            ' cmdOk_Click only closes with OK when a table is selected, so SelectedItem is set
            ' here.
            Dim tbl = m_Tables(CStr(cboTable.SelectedItem))
            ' Each ticked field becomes Table.Field@ followed by its BaseType as an integer, for
            ' example Sale.Qty@2; with nothing ticked exps is "".
            exps = String.Join(",", lstFields.CheckedItems.Cast(Of String)().Select(Function(f) tbl.Name & "." & f & "@" & CInt(tbl.Fields(f).BaseType)))
            fldName = tbl.Name
        End If
        Return ret
    End Function

    Private Sub cboTable_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboTable.SelectedIndexChanged
        lstFields.Items.Clear()
        Dim tbl = m_Tables(CStr(cboTable.SelectedItem))
        Dim usedList As String = ""
        ' m_Used maps a table name to a comma list of its fields already in use; when m_Used is
        ' Nothing, usedList stays "" and every field is listed.
        If m_Used IsNot Nothing Then m_Used.TryGetValue(tbl.Name, usedList)
        For Each f As ESDBField In tbl.Fields
            If PubFunc.ItemExists(f.Name, usedList, ",") Then Continue For
            ' With Vary every base type is offered; otherwise a field shows only when its
            ' BaseType's integer equals dataType's.
            If m_DataType <> Enum_ExpDataType.Enum_ExpDataType_Vary AndAlso CInt(f.BaseType) <> CInt(m_DataType) Then Continue For
            lstFields.Items.Add(f.Name)
        Next
    End Sub

    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        ' Without a selected table the click does nothing and the dialog stays open.
        If cboTable.SelectedItem Is Nothing Then Return
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
