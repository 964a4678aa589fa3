''' <summary>The saved filters of one owner (template or view, filter type, task table, user): delete one, or load the chosen one.</summary>
Public Class frmDat_ManageFilters
    Inherits BaseDialogForm

    ''' <summary>
    ''' Each item is a DataRowView from GetList's rows, listed by its "filterdesc" column.
    ''' </summary>
    Friend WithEvents lstFilters As New ListBox With {.Name = "lstFilters", .Location = New Point(12, 12), .Size = New Size(460, 220), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom, .DisplayMember = "filterdesc"}
    Friend WithEvents cmdDelete As New Button With {.Name = "cmdDelete", .Text = "删除", .Location = New Point(12, 244), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left}
    ''' <summary>
    ''' This button has no DialogResult, so OK goes through cmdOk_Click, which insists on a
    ''' selection.
    ''' </summary>
    Friend WithEvents cmdOk As New Button With {.Name = "cmdOk", .Text = "确定", .Location = New Point(316, 244), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
    Friend WithEvents cmdCancel As New Button With {.Name = "cmdCancel", .Text = "取消", .Location = New Point(397, 244), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .DialogResult = DialogResult.Cancel}

    ''' <summary>
    ''' ShowAndReturn and cmdDelete_Click share this repository; it is connected in ShowAndReturn
    ''' before the dialog opens.
    ''' </summary>
    Private ReadOnly m_Repo As New cDataFilterRepo

    Public Sub New()
        ClientSize = New Size(484, 279)
        Controls.AddRange({lstFilters, cmdDelete, cmdOk, cmdCancel})
        CancelButton = cmdCancel
        Text = Lang.Sug("R25424", "查询管理")
    End Sub

    Public Function ShowAndReturn(rtId As String, filterType As CesEnum_FilterType, tId As Integer, ByRef filter As CESType_DataFilter) As DialogResult
        m_Repo.Connect(gESServer, "", "")
        ' Only the current user's filters for this owner are listed.
        lstFilters.DataSource = m_Repo.GetList(rtId, filterType, tId, gx.sib.Id)
        ' Any other result, such as Cancel or closing the window, returns Cancel and leaves filter
        ' untouched.
        If ShowDialog() <> DialogResult.OK Then Return DialogResult.Cancel
        ' cmdOk_Click ensures there is a selected item. Each field of filter is copied from the
        ' row's column of the same name, except that DataFilter comes from "filter".
        Dim r = DirectCast(lstFilters.SelectedItem, DataRowView).Row
        filter.DfId = CInt(r("dfid"))
        filter.RtId = CStr(r("rtid"))
        filter.TvType = CType(CInt(r("tvtype")), CesEnum_FilterType)
        filter.UserId = CInt(r("userid"))
        filter.TId = CInt(r("tid"))
        filter.DataType = CInt(r("datatype"))
        filter.DataFilter = CStr(r("filter"))
        filter.FilterDesc = CStr(r("filterdesc"))
        Return DialogResult.OK
    End Function

    Private Sub cmdDelete_Click(sender As Object, e As EventArgs) Handles cmdDelete.Click
        Dim v = TryCast(lstFilters.SelectedItem, DataRowView)
        If v Is Nothing Then Return
        ' The filter is deleted from the store first; if that fails, the repository's error is
        ' shown and the list stays as it was.
        If Not m_Repo.Delete(CInt(v.Row("dfid"))) Then
            ErrorControl.EchoError(m_Repo, 0)
            Return
        End If
        ' Removing the row from the bound table takes it out of the list without reloading.
        DirectCast(lstFilters.DataSource, DataTable).Rows.Remove(v.Row)
    End Sub

    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        If lstFilters.SelectedItem Is Nothing Then
            ErrorControl.EchoMsg(Lang.Sug("R25425", "请选择一个查询"))
            Return
        End If
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
