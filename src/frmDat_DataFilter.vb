' A modal dialog edits a data filter for one record type and passes the result back to the caller.
' ShowAndReturn stores the incoming filter, table source and record-type id, maps the tree type to
' a filter type, then shows the form. Load builds the table SQL and fills the UoDataFilter control
' through TransferFilterByTables. Apply writes the control's filter back to the caller only on OK.
' The OK button saves a reusable copy instead, and Manage reloads the control from a stored filter
' picked in another dialog.
Option Compare Text

Public Class frmDat_DataFilter : Inherits BaseDialogForm
    Private m_rtId As String
    Private m_filter As String
    Private m_tId As Integer
    Private m_CopyFilterDfId As Integer
    Private m_CopyFilter As CESType_DataFilter = New CESType_DataFilter
    Private m_Tables As Object
    Private m_FT As CesEnum_FilterType
    Private m_TablesSql As String

    Public Shadows Function ShowAndReturn(rtId As String, tp As CESEnum_DataTvType, tabs As Object, ByRef filter As String) As System.Windows.Forms.DialogResult
        m_filter = filter
        m_Tables = tabs
        m_tId = 0
        m_rtId = rtId
        If tp = CESEnum_DataTvType.Done OrElse tp = CESEnum_DataTvType.Todo Then
            Dim iPos As Integer = rtId.IndexOf("/")
            If iPos > 0 Then
                m_rtId = Mid(rtId, 1, iPos)
                m_tId = Mid(rtId, iPos + 2)
            End If
        End If

        If tp = CESEnum_DataTvType.Done Then
            m_FT = CesEnum_FilterType.CesDone
        ElseIf tp = CESEnum_DataTvType.Todo Then
            m_FT = CesEnum_FilterType.CesTodo
        ElseIf tp = CESEnum_DataTvType.View Then
            m_FT = CesEnum_FilterType.CesView
        ElseIf tp = CESEnum_DataTvType.FilterFolder Then
            m_FT = CesEnum_FilterType.CesPopList
        Else
            m_FT = CesEnum_FilterType.CesTmp
        End If

        ' ShowDialog blocks until a button closes the form. The ByRef filter is overwritten only
        ' on OK, so Cancel leaves the caller's string unchanged.
        Me.ShowDialog()
        ShowAndReturn = Me.DialogResult
        If Me.DialogResult.Equals(Windows.Forms.DialogResult.OK) Then
            filter = m_filter
        End If
    End Function

    Private Sub btnApp_Click(sender As Object, e As EventArgs) Handles btnApp.Click
        ' When GetFilter returns False the dialog stays open and m_filter is not used.
        If Not Me.UoDataFilter.GetFilter(m_filter) Then Exit Sub
        ' The advanced-mode state is stored per m_rtId so that the next Init can restore it
        ' through GetDataFilterAdv.
        SettingXmlHelper.SaveDataFilterAdv(m_rtId, Me.UoDataFilter.AdvChecked())
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmDat_DataFilter_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Pop-list filters (FilterFolder) hide OK and Manage, which leaves only Apply and Cancel.
        btnOk.Visible = m_FT <> CesEnum_FilterType.CesPopList
        btnManage.Visible = m_FT <> CesEnum_FilterType.CesPopList
        m_TablesSql = DataFilterFunc.SelectTableArraysSql(m_Tables)

        Me.UoDataFilter_Init(m_filter)
    End Sub

    Private Sub UoDataFilter_Init(ByVal filter As String)
        ' A cESQry or ESRtTables source rewrites the field names before the control sees the
        ' filter. Any other source passes the filter through unchanged.
        filter = TransferFilterByTables(filter)
        Me.UoDataFilter.Init(m_TablesSql, filter, m_FT, SettingXmlHelper.GetDataFilterAdv(m_rtId))
    End Sub
    Private Function TransferFilterByTables(ByVal filter As String) As String
        TransferFilterByTables = filter
        If TypeOf m_Tables Is cESQry Then
            TransferFilterByTables = DirectCast(m_Tables, cESQry).ReplaceFilterFlds(TransferFilterByTables)
        ElseIf TypeOf m_Tables Is ESRtTables Then
            TransferFilterByTables = DirectCast(m_Tables, ESRtTables).ReplaceFilterFlds(TransferFilterByTables, True)
        End If
    End Function

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Dim df As String = ""
        Dim DftName As String = ""
        On Error GoTo Err_Handle
        If Not Me.UoDataFilter.GetFilter(df, DftName) Then Exit Sub
        ' An empty filter is raised as an error and reported by Err_Handle, so nothing is saved.
        If df = "" Then Err.Raise(ESEnum_Error.err_FilterNoCriteria)

        m_CopyFilter.DataFilter = df
        '     说明:重复使用时过滤器名称后台无需保存保留前台自动生成的过滤器名称
        '         数据维护保存以供重复使用界面完成输入,保存到数据库List_DataFilter
        '            FilterDESC字段
        m_CopyFilter.FilterDesc = DftName

        ' After a save or a Manage selection, m_CopyFilterDfId is nonzero. The identity fields
        ' already on m_CopyFilter are then kept rather than reset to this dialog's values.
        If m_CopyFilterDfId = 0 Then
            With m_CopyFilter
                .RtId = m_rtId
                .TvType = m_FT
                .UserId = gx.sib.Id
                .TId = m_tId
                .DataType = 0
            End With
        End If

        If CMControl.SaveFilter(m_CopyFilter) Then
            m_CopyFilterDfId = m_CopyFilter.DfId
        End If

Err_Exit:
        Exit Sub
Err_Handle:
        ' Errors, the empty-filter one included, are shown here and the sub exits without closing
        ' the dialog.
        ErrorControl.EchoError(Err.Number, Err.Description, Err.Source, True, 0)
        Resume Err_Exit
    End Sub

    Private Sub btnMngFilter_Click(sender As Object, e As EventArgs) Handles btnManage.Click
        '访问数据库重新刷新值
        If Not SelectFilterMain(m_rtId, m_FT, m_tId, m_CopyFilter) Then Exit Sub
        ' Keeping the chosen filter's id means a later OK saves over that filter's identity
        ' instead of starting a new one.
        m_CopyFilterDfId = m_CopyFilter.DfId

        UoDataFilter_Init(m_CopyFilter.DataFilter)
    End Sub

    Private Shared Function SelectFilterMain(rt As String, tp As CesEnum_FilterType, tId As Integer,
                                             ByRef df As CESType_DataFilter) As Boolean
        ' The manage dialog fills df through ByRef and is disposed after it closes. The function
        ' returns True only when that dialog ends with OK.
        Dim F As frmDat_ManageFilters = New frmDat_ManageFilters
        SelectFilterMain = (F.ShowAndReturn(rt, tp, tId, df) = Windows.Forms.DialogResult.OK)
        F.Dispose()
        F = Nothing

    End Function

End Class
