''' <summary>
''' The result fields of a simple view: the fields of its tables on the left, the chosen ones on
''' the right (name=expression). OK writes the chosen fields into the view's Fields, in order.
''' </summary>
Public Class frmDgn_SelectViewFlds
    Inherits BaseDialogForm

    Friend WithEvents lstAvail As New ListBox With {.Name = "lstAvail", .SelectionMode = SelectionMode.MultiExtended, .IntegralHeight = False, .Location = New Point(12, 12), .Size = New Size(220, 300), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Bottom}
    Friend WithEvents cmdAdd As New Button With {.Name = "cmdAdd", .Text = ">", .Location = New Point(240, 120), .Size = New Size(40, 25)}
    Friend WithEvents cmdRemove As New Button With {.Name = "cmdRemove", .Text = "<", .Location = New Point(240, 152), .Size = New Size(40, 25)}
    Friend WithEvents lstChosen As New ListBox With {.Name = "lstChosen", .SelectionMode = SelectionMode.MultiExtended, .IntegralHeight = False, .Location = New Point(288, 12), .Size = New Size(260, 300), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom}
    Friend WithEvents cmdOk As New Button With {.Name = "cmdOk", .Text = "确定", .Location = New Point(392, 322), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
    Friend WithEvents cmdCancel As New Button With {.Name = "cmdCancel", .Text = "取消", .Location = New Point(473, 322), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .DialogResult = DialogResult.Cancel}

    ''' <summary>
    ''' Keyed by the field's Expr, case-insensitively, so the text of an lstAvail item maps back to
    ''' its field.
    ''' </summary>
    Private ReadOnly m_Avail As New Dictionary(Of String, ESDBField)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' The chosen fields in display order; lstChosen's indices match it one to one, which
    ''' cmdRemove_Click relies on.
    ''' </summary>
    Private ReadOnly m_Chosen As New List(Of ESDBField)

    Public Sub New()
        ClientSize = New Size(560, 357)
        Controls.AddRange({lstAvail, cmdAdd, cmdRemove, lstChosen, cmdOk, cmdCancel})
        CancelButton = cmdCancel
        Resizable = True
        Text = Lang.Sug("R37058", "选择结果字段")
    End Sub

    Public Function ShowAndReturn(view As ESDBView) As DialogResult
        For Each tbl As ESDBTable In GetDBTables(New CESType_FilterTable With {.dtNames = view.BaseTables}, True, False)
            For Each f As ESDBField In tbl.Fields
                m_Avail(f.Expr) = f
                lstAvail.Items.Add(f.Expr)
            Next
        Next
        ' Starts with the view's current fields, but in a separate list, so Cancel leaves
        ' view.Fields unchanged.
        m_Chosen.AddRange(view.Fields)
        ShowChosen()
        Dim ret = ShowDialog()
        If ret = DialogResult.OK Then
            view.Fields.Clear()
            ' The fields are written back numbered 0, 1, 2 and on, in the order shown.
            For i As Integer = 0 To m_Chosen.Count - 1
                m_Chosen(i).No = i
                view.Fields.Add(m_Chosen(i))
            Next
        End If
        Return ret
    End Function

    Private Sub ShowChosen()
        lstChosen.Items.Clear()
        For Each f In m_Chosen
            lstChosen.Items.Add(f.Name & "=" & f.Expr)
        Next
    End Sub

    ''' <summary>A chosen field is named after its column; a name already taken becomes Table_Field, then Table_Field2...</summary>
    Private Function FreeName(f As ESDBField) As String
        Dim name = f.Name
        ' Example: with Qty already chosen, adding Sale.Qty gives Sale_Qty; if Sale_Qty is taken
        ' too, the loop gives Sale_Qty2, then Sale_Qty3. Names compare case-insensitively.
        If m_Chosen.Exists(Function(c) String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase)) Then name = f.Expr.Replace(".", "_")
        ' n starts at 1 and is raised before use, so the first number appended is 2.
        Dim n As Integer = 1, stem = name
        While m_Chosen.Exists(Function(c) String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase))
            n += 1
            name = stem & n
        End While
        Return name
    End Function

    Private Sub cmdAdd_Click(sender As Object, e As EventArgs) Handles cmdAdd.Click
        For Each expr As String In lstAvail.SelectedItems
            Dim f = m_Avail(expr)
            Dim name = FreeName(f)
            ' A new field copies only Name, RealName, Expr and BaseType; since FreeName checks
            ' m_Chosen as it grows, two picks with the same column name in one click still get
            ' different names.
            m_Chosen.Add(New ESDBField With {.Name = name, .RealName = name, .Expr = f.Expr, .BaseType = f.BaseType})
        Next
        ShowChosen()
    End Sub

    Private Sub cmdRemove_Click(sender As Object, e As EventArgs) Handles cmdRemove.Click
        ' Indices are removed highest first so each removal leaves the lower ones in place:
        ' selected 1 and 3 remove 3, then 1. ToList takes the indices before the list changes.
        For Each i As Integer In lstChosen.SelectedIndices.Cast(Of Integer)().OrderByDescending(Function(x) x).ToList()
            m_Chosen.RemoveAt(i)
        Next
        ShowChosen()
    End Sub

    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        ' OK needs at least one chosen field; otherwise the message shows and the dialog stays
        ' open.
        If m_Chosen.Count = 0 Then
            ErrorControl.EchoMsg(R("R37031"))
            Return
        End If
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
