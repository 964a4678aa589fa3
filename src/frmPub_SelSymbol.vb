''' <summary>
''' Picks a symbol a separator may name as {name}: the symbols ESStd2dBarCode.MakeSplitCharsSpec
''' knows, with the character codes they stand for. OK (or a double-click) hands back the name.
''' </summary>
Public Class frmPub_SelSymbol
    Inherits BaseDialogForm

    Friend WithEvents lstSymbol As New ListBox With {.Name = "lstSymbol", .Location = New Point(12, 12), .Size = New Size(240, 200), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom}
    Friend WithEvents cmdOk As New Button With {.Name = "cmdOk", .Text = "确定", .Location = New Point(96, 222), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
    Friend WithEvents cmdCancel As New Button With {.Name = "cmdCancel", .Text = "取消", .Location = New Point(177, 222), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .DialogResult = DialogResult.Cancel}

    Public Sub New()
        ClientSize = New Size(264, 257)
        Controls.AddRange({lstSymbol, cmdOk, cmdCancel})
        CancelButton = cmdCancel
        Text = Lang.Sug("R59530", "插入符号")
        For Each kv In ESStd2dBarCode.Symbols
            ' Each entry shows its name and the hex codes of its characters: a two-character value
            ' of codes 13 and 10 shows as the name followed by (0x0D 0x0A). The item's Id keeps
            ' the bare name.
            lstSymbol.Items.Add(New Ocx11.CboItem(kv.Key & "  (" & String.Join(" ", kv.Value.Select(Function(c) "0x" & AscW(c).ToString("X2"))) & ")", kv.Key))
        Next
    End Sub

    Public Function ShowAndReturn(ByRef symbolName As String) As DialogResult
        Dim ret = ShowDialog()
        ' SelectedItem is set here, since cmdOk_Click closes with OK only when an item is
        ' selected.
        If ret = DialogResult.OK Then symbolName = CStr(DirectCast(lstSymbol.SelectedItem, Ocx11.CboItem).Id)
        Return ret
    End Function

    ''' <summary>
    ''' Both the OK button and a double-click on the list land here.
    ''' </summary>
    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click, lstSymbol.DoubleClick
        If lstSymbol.SelectedItem Is Nothing Then
            ErrorControl.EchoMsg(Lang.Sug("R59531", "请选择符号"))
            Return
        End If
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
