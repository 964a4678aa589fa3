' Lets the user create or edit a computed attachment field on a runtime table through a modal
' dialog. ShowAndReturn stores the table and an optional existing field, and the Load handler then
' fills the name and formula boxes from that field. The formula button opens the formula editor on
' the current text. OK validates the input, rejects a name already used on the table, saves
' through the repository, and adds a new field to the table's list. Option Compare Text makes the
' duplicate-name comparison in OK case-insensitive.
Option Compare Text

Imports ESCore

Public Class frmDgn_AttchFldCompute
    Inherits BaseDialogForm

    Dim m_Rt As ESRtTable
    ''' <summary>
    ''' Nothing means a new field is being created, and cmdOk_Click builds it.
    ''' </summary>
    Dim m_RtFld As ESAttchField

    ''' <summary>
    ''' Both fields must be set before the dialog opens, because the formula button and OK use m_Rt
    ''' without checking it for Nothing.
    ''' </summary>
    Public Function ShowAndReturn(ByVal rtTable As ESRtTable, Optional ByVal rtFld As ESAttchField = Nothing) As System.Windows.Forms.DialogResult

        m_Rt = rtTable
        m_RtFld = rtFld

        Return Me.ShowDialog()

    End Function

    Private Sub btnExpr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExpr.Click
        Try
            Dim expr As String = txtExpr.Text

            ' If the editor returns False, the text box is left unchanged.
            If Not CMControl.FormulaEditor(expr, False, Enum_ExpDataType.EXDT_VALUE, Enum_esExpUseFor.ESEXPUSEFOR_Attch_Comput, _
                                           Enum_ExpDataType.EXDT_NUMBER, m_Rt.Name, "", "", False, 0, "", "", "", False) Then Return
            '将输出结果显示在公式文本框内
            txtExpr.Text = expr
        Catch ex As Exception
            ErrorControl.EchoError(ex, -1, "", 0)
        End Try
    End Sub


    Private Sub frmDgn_AttchFldCompute_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            If m_RtFld IsNot Nothing Then
                txtName.Text = m_RtFld.Name
                txtExpr.Text = m_RtFld.AttchExpr
            End If
        Catch ex As Exception
            ErrorControl.EchoError(ex, -1, "", 0)
        End Try
    End Sub

#Region "ToolBar Command Process"

    ''' <summary>
    ''' Checks run in order and stop at the first failure, with a message and focus moved to the
    ''' offending box.
    ''' </summary>
    Private Function Form_Check() As Object
        Dim chk As Boolean = True

        chk = Not String.IsNullOrWhiteSpace(txtName.Text)
        If Not chk Then
            ErrorControl.EchoMsg(Lang.Sug("R87204", "请输入字段名"))
            txtName.Focus()
            Return False
        End If
        ' The normalised name is written back, so the user sees the name that is validated and
        ' later saved.
        Dim newFldName As String = NameUtil.Alternative(txtName.Text, "")
        txtName.Text = newFldName
        Dim msg As String = ""
        If Not NameUtil.IsValidRtFieldName(newFldName, msg) Then
            ErrorControl.EchoMsg(msg)
            txtName.Focus()
            Return False
        End If

        chk = Not String.IsNullOrWhiteSpace(txtExpr.Text)
        If Not chk Then
            ErrorControl.EchoMsg(Lang.Sug("R87205", "请输入计算公式"))
            txtExpr.Focus()
            Return False
        End If

        Return True

    End Function

    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Try

            If Not Form_Check() Then Return

            If m_RtFld Is Nothing Then
                m_RtFld = New ESAttchField
                m_RtFld.RtId = m_Rt.RtId
                m_RtFld.RttId = m_Rt.Id
                m_RtFld.AttchType = CESEnum_AttchFldType.AFT_Compute_Field
                ' A new field is numbered after all regular and attachment fields, so 5 fields and
                ' 2 attachment fields give No = 8.
                m_RtFld.No = (m_Rt.Fields.Count + m_Rt.AttchFields.Count) + 1
            End If
            ' A refused name or a failed save puts the old name and formula back.
            Dim oldName As String = m_RtFld.Name, oldExpr As String = m_RtFld.AttchExpr

            m_RtFld.Name = txtName.Text.Trim
            m_RtFld.AttchExpr = txtExpr.Text.Trim

            If m_Rt.Fields.FindByNameOrAlias(m_RtFld.Name) IsNot Nothing OrElse _
               m_Rt.AttchFields.Exists(Function(AFld As ESAttchField) AFld.Name = m_RtFld.Name AndAlso AFld.Id <> m_RtFld.Id) Then
                ErrorControl.EchoMsg(Lang.Format(Lang.Sug("R25673", "字段名 @ 在数据表 @ 上已定义成其他字段或者别名，请重新输入名称。"), m_RtFld.Name, m_Rt.Name))
                m_RtFld.Name = oldName : m_RtFld.AttchExpr = oldExpr
                Return
            End If

            Dim dbo As New ESAttchFieldRepo
            dbo.Connect(AppConfig.ConnectionString, "", "")
            ' On failure the repository object is passed to EchoError to report the error.
            If Not dbo.Save(m_RtFld) Then
                ErrorControl.EchoError(dbo, 0)
                m_RtFld.Name = oldName : m_RtFld.AttchExpr = oldExpr
                Return
            End If
            ' A new field joins the table's list only once it is saved.
            If Not m_Rt.AttchFields.Contains(m_RtFld) Then m_Rt.AttchFields.Add(m_RtFld)

            ' This becomes the value ShowAndReturn returns to the caller.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ErrorControl.EchoError(ex, -1, "", 0)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            ErrorControl.EchoError(ex, -1, "", 0)
        End Try
    End Sub

#End Region

End Class
