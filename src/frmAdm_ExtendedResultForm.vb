''' <summary>Shows a decoded barcode's parsed result: its kind, its display text and each of its fields.</summary>
Public Class frmAdm_ExtendedResultForm
    Inherits BaseDialogForm

    ''' <summary>
    ''' The box is read-only, does not wrap and is anchored on all four sides, so it grows with the
    ''' dialog, which is made resizable below.
    ''' </summary>
    Friend txtResult As New TextBox With {.Name = "txtResult", .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False,
        .Location = New Point(12, 12), .Size = New Size(400, 260), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom}
    Friend cmdClose As New Button With {.Name = "cmdClose", .Text = "关闭", .Location = New Point(337, 282), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .DialogResult = DialogResult.Cancel}

    Public Sub New()
        ClientSize = New Size(424, 317)
        Controls.AddRange({txtResult, cmdClose})
        CancelButton = cmdClose
        Resizable = True
        Text = Lang.Sug("R59535", "扩展解析结果")
    End Sub

    ''' <summary>The parsed result to show.</summary>
    Public Property Result As Object

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Result must be set before the dialog is shown; if it is Nothing, the box stays empty.
        If Result Is Nothing Then Return
        Dim lines As New List(Of String)
        ' Only public properties without index parameters are read, sorted by name. Array values
        ' are joined with ", ", and Nothing or empty values are skipped. For example, Text = "abc"
        ' and Points = {1, 2} give "Points: 1, 2" and then "Text: abc".
        For Each p In Result.GetType().GetProperties().Where(Function(x) x.GetIndexParameters().Length = 0).OrderBy(Function(x) x.Name)
            Dim v = p.GetValue(Result, Nothing)
            If TypeOf v Is Array Then v = String.Join(", ", DirectCast(v, Array).Cast(Of Object)())
            If v IsNot Nothing AndAlso CStr(v.ToString()) <> "" Then lines.Add(p.Name & ": " & v.ToString())
        Next
        txtResult.Text = String.Join(vbCrLf, lines)
        ' Focus starts on the close button rather than in the text box.
        ActiveControl = cmdClose
    End Sub
End Class
