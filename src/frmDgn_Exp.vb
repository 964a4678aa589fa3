''' <summary>
''' The expression editor: the expression text, the fields of its tables to insert (double-click),
''' OK verifies the expression through cExpressionWrapper and hands it back; Cancel keeps the old one.
''' </summary>
Public Class frmDgn_Exp
    Inherits BaseDialogForm

    ''' <summary>
    ''' Enter in the multiline txtExp starts a new line, because AcceptButton is cleared in the
    ''' constructor, so OK only happens by clicking it.
    ''' </summary>
    Friend WithEvents txtExp As New TextBox With {.Name = "txtExp", .Multiline = True, .ScrollBars = ScrollBars.Vertical, .Location = New Point(12, 12), .Size = New Size(360, 200), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom}
    Friend WithEvents lstFields As New ListBox With {.Name = "lstFields", .Location = New Point(384, 12), .Size = New Size(200, 200), .Anchor = AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom}
    Friend WithEvents cmdOk As New Button With {.Name = "cmdOk", .Text = "确定", .Location = New Point(428, 224), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
    Friend WithEvents cmdCancel As New Button With {.Name = "cmdCancel", .Text = "取消", .Location = New Point(509, 224), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .DialogResult = DialogResult.Cancel}

    ''' <summary>
    ''' m_UseFor comes from ShowAndReturn and is handed to Verify in cmdOk_Click; m_Multi and
    ''' m_BaseType are what that Verify call leaves in them, and ShowAndReturn hands them back on
    ''' OK.
    ''' </summary>
    Private m_UseFor As Enum_esExpUseFor
    Private m_Multi As Boolean
    Private m_BaseType As Integer

    Public Sub New()
        ClientSize = New Size(596, 259)
        Controls.AddRange({txtExp, lstFields, cmdOk, cmdCancel})
        ' With no accept button, Enter in the multiline text box inserts a line break instead of
        ' pressing OK, so the verify step in cmdOk_Click cannot be skipped by a key press.
        AcceptButton = Nothing
        CancelButton = cmdCancel
        Resizable = True
        Text = Lang.Sug("R37050", "表达式")
    End Sub

    Public Function ShowAndReturn(ByRef expr As String, ByRef multi As Boolean, ByRef dataType As Enum_ExpDataType, useFor As Enum_esExpUseFor,
                                  resultType As Enum_ExpDataType, fromDs As String, a7 As String, title As String, a9 As Boolean, a10 As Integer,
                                  a11 As String, a12 As String, a13 As String, a14 As String, a15 As Boolean) As DialogResult
        m_UseFor = useFor
        If Not String.IsNullOrEmpty(title) Then Text = title
        txtExp.Text = expr
        lstFields.Items.Clear()
        ' A null fromDs is read as "", empty entries of the comma list are skipped and each table
        ' name is trimmed; each column key becomes an item such as Sale.Qty.
        For Each t As String In If(fromDs, "").Split({","c}, StringSplitOptions.RemoveEmptyEntries)
            For Each c In gESServer.Columns(t.Trim())
                lstFields.Items.Add(t.Trim() & "." & c.Key)
            Next
        Next
        ' expr, multi and dataType change only on OK; on Cancel they keep what the caller passed.
        Dim ret As DialogResult = ShowDialog()
        If ret = DialogResult.OK Then
            expr = txtExp.Text.Trim()
            multi = m_Multi
            dataType = CType(m_BaseType, Enum_ExpDataType)
        End If
        Return ret
    End Function

    Private Sub lstFields_DoubleClick(sender As Object, e As EventArgs) Handles lstFields.DoubleClick
        If lstFields.SelectedItem Is Nothing Then Return
        ' Replaces the current selection in txtExp with the Table.Column text, or inserts it at
        ' the caret when nothing is selected.
        txtExp.SelectedText = CStr(lstFields.SelectedItem)
        txtExp.Focus()
    End Sub

    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        Dim w As New cExpressionWrapper
        w.Conn(gESServer)
        ' The wrapper gets the distinct table prefixes of the listed fields: items Sale.Qty,
        ' Sale.Price and Item.Name give "Sale,Item", so a table that listed no columns is not
        ' passed.
        w.setDts(String.Join(",", lstFields.Items.Cast(Of String)().Select(Function(f) f.Split("."c)(0)).Distinct()))
        Dim expr As String = txtExp.Text, errStr As String = ""
        ' Verify sees the untrimmed text, while ShowAndReturn hands back the trimmed one. On
        ' failure the message shows and the dialog stays open, since cmdOk has no DialogResult of
        ' its own.
        If Not w.Verify(m_UseFor, expr, errStr, m_Multi, m_BaseType) Then
            ErrorControl.EchoMsg(w.ErrDescription)
            Return
        End If
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
