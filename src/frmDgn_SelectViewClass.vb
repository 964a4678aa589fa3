''' <summary>
''' The class picker: the class tree of one kind (view classes, or a standard type's classes
''' through CMControl.has); a class may be added under the chosen one. OK hands back its id and
''' full name.
''' </summary>
Public Class frmDgn_SelectViewClass
    Inherits BaseDialogForm

    Friend WithEvents tvClass As New TreeView With {.Name = "tvClass", .HideSelection = False, .Location = New Point(12, 12), .Size = New Size(300, 260), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom}
    Friend WithEvents txtNewName As New TextBox With {.Name = "txtNewName", .Location = New Point(12, 282), .Size = New Size(200, 23), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left}
    Friend WithEvents cmdAdd As New Button With {.Name = "cmdAdd", .Text = "新增分类", .Location = New Point(220, 281), .Size = New Size(92, 25), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left}
    Friend WithEvents cmdOk As New Button With {.Name = "cmdOk", .Text = "确定", .Location = New Point(156, 318), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
    Friend WithEvents cmdCancel As New Button With {.Name = "cmdCancel", .Text = "取消", .Location = New Point(237, 318), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .DialogResult = DialogResult.Cancel}

    ''' <summary>Which class tree: "view" or "std&lt;type&gt;".</summary>
    Public Property Kind As String = "view"
    ''' <summary>Whether a class was added while the dialog was open.</summary>
    Public Property AddedNew As Boolean

    Private m_Repo As ESClassRepo(Of ESClassItem)
    Private m_Chosen As ESClassItem

    Public Sub New()
        ClientSize = New Size(324, 353)
        Controls.AddRange({tvClass, txtNewName, cmdAdd, cmdOk, cmdCancel})
        CancelButton = cmdCancel
        Text = Lang.Sug("R37051", "选择分类")
    End Sub

    Public Function ShowAndReturn(ByRef classId As Integer, ByRef className As String, a3 As String, canAdd As Boolean, ByRef setACL As Boolean) As Boolean
        m_Repo = New ESClassRepo(Of ESClassItem)(Kind)
        m_Repo.Connect(gESServer, "", "")
        txtNewName.Visible = canAdd
        cmdAdd.Visible = canAdd
        LoadTree(classId)
        If ShowDialog() <> DialogResult.OK Then Return False
        Dim c = m_Chosen
        classId = c.Id
        className = c.FullName
        Return True
    End Function

    Private Sub LoadTree(selectId As Integer)
        tvClass.Nodes.Clear()
        Dim nodes As New Dictionary(Of Integer, TreeNode)
        Dim all = m_Repo.GetAll()
        For Each c In all
            nodes(c.Id) = New TreeNode(c.Name) With {.Name = CStr(c.Id), .Tag = c}
        Next
        For Each c In all
            If c.ParentId <> 0 AndAlso nodes.ContainsKey(c.ParentId) Then nodes(c.ParentId).Nodes.Add(nodes(c.Id)) Else tvClass.Nodes.Add(nodes(c.Id))
        Next
        tvClass.ExpandAll()
        If nodes.ContainsKey(selectId) Then tvClass.SelectedNode = nodes(selectId)
    End Sub

    Private Sub cmdAdd_Click(sender As Object, e As EventArgs) Handles cmdAdd.Click
        Dim name = txtNewName.Text.Trim()
        If name = "" Then
            ErrorControl.EchoMsg(Lang.Sug("R37052", "请输入分类名称"))
            Return
        End If
        Dim parentId = If(tvClass.SelectedNode Is Nothing, 0, DirectCast(tvClass.SelectedNode.Tag, ESClassItem).Id)
        Dim id = m_Repo.Add(parentId, name)
        AddedNew = True
        txtNewName.Text = ""
        LoadTree(id)
    End Sub

    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        If tvClass.SelectedNode Is Nothing Then
            ErrorControl.EchoMsg(Lang.Sug("R37053", "请选择分类"))
            Return
        End If
        ' Kept here: under Mono the tree has no selected node any more once the dialog is closed.
        m_Chosen = DirectCast(tvClass.SelectedNode.Tag, ESClassItem)
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
