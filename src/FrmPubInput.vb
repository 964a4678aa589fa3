''' <summary>Asks for one line of text: the title, a prompt and the text box; OK hands back the trimmed text.</summary>
Public Class FrmPubInput
    Inherits BaseDialogForm

    Friend WithEvents lblPrompt As New Label With {.Name = "lblPrompt", .AutoSize = True, .Location = New Point(12, 12)}
    Friend WithEvents txtValue As New TextBox With {.Name = "txtValue", .Location = New Point(12, 36), .Size = New Size(320, 23), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}
    Friend WithEvents cmdOk As New Button With {.Name = "cmdOk", .Text = "确定", .Location = New Point(176, 72), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .DialogResult = DialogResult.OK}
    Friend WithEvents cmdCancel As New Button With {.Name = "cmdCancel", .Text = "取消", .Location = New Point(257, 72), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .DialogResult = DialogResult.Cancel}

    Public Sub New()
        ClientSize = New Size(344, 107)
        Controls.AddRange({lblPrompt, txtValue, cmdOk, cmdCancel})
        AcceptButton = cmdOk
        CancelButton = cmdCancel
    End Sub

    ''' <summary>a4, a5 and a6 are not used by this dialog.</summary>
    Public Function ShowAndReturn(title As String, prompt As String, ByRef value As String, a4 As String, a5 As Boolean, a6 As Boolean) As DialogResult
        Text = title
        lblPrompt.Text = prompt
        txtValue.Text = value
        Dim ret = ShowDialog()
        If ret = DialogResult.OK Then value = txtValue.Text.Trim()
        Return ret
    End Function
End Class
