''' <summary>
''' The view designer's table picker: the database's tables to tick and, unless mode is 2 (tables
''' only), the join conditions between their fields. OK hands back the ticked tables as a comma
''' list and the joins as &lt;joins&gt;&lt;join left op right/&gt;...&lt;/joins&gt; ("" without joins).
''' </summary>
Public Class frmDgn_SelectTable
    Inherits BaseDialogForm

    Friend WithEvents lstTables As New CheckedListBox With {.Name = "lstTables", .CheckOnClick = True, .IntegralHeight = False, .Location = New Point(12, 12), .Size = New Size(180, 270), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Bottom}
    Friend WithEvents cboLeft As New ComboBox With {.Name = "cboLeft", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(204, 12), .Size = New Size(170, 23)}
    Friend WithEvents cboOp As New ComboBox With {.Name = "cboOp", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(380, 12), .Size = New Size(50, 23)}
    Friend WithEvents cboRight As New ComboBox With {.Name = "cboRight", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(436, 12), .Size = New Size(170, 23)}
    Friend WithEvents cmdAddJoin As New Button With {.Name = "cmdAddJoin", .Text = "添加", .Location = New Point(612, 11), .Size = New Size(60, 25)}
    Friend WithEvents lstJoin As New ListBox With {.Name = "lstJoin", .IntegralHeight = False, .Location = New Point(204, 44), .Size = New Size(402, 238), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom}
    Friend WithEvents cmdDelJoin As New Button With {.Name = "cmdDelJoin", .Text = "删除", .Location = New Point(612, 44), .Size = New Size(60, 25)}
    Friend WithEvents cmdOk As New Button With {.Name = "cmdOk", .Text = "确定", .Location = New Point(516, 292), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .DialogResult = DialogResult.OK}
    Friend WithEvents cmdCancel As New Button With {.Name = "cmdCancel", .Text = "取消", .Location = New Point(597, 292), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .DialogResult = DialogResult.Cancel}

    ''' <summary>The join conditions as {left, op, right}.</summary>
    Private ReadOnly m_Joins As New List(Of String())
    ''' <summary>
    ''' Mode as given to ShowAndReturn; with 2, lstTables_ItemCheck skips refilling the join field
    ''' lists.
    ''' </summary>
    Private m_Mode As Integer

    Public Sub New()
        ClientSize = New Size(684, 327)
        Controls.AddRange({lstTables, cboLeft, cboOp, cboRight, cmdAddJoin, lstJoin, cmdDelJoin, cmdOk, cmdCancel})
        ' cboOp starts at "=" and is a drop-down list, so cmdAddJoin_Click always finds an
        ' operator selected.
        cboOp.Items.AddRange({"=", "<>", ">", ">=", "<", "<="})
        cboOp.SelectedIndex = 0
        CancelButton = cmdCancel
        Resizable = True
        Text = Lang.Sug("R37056", "选择数据表")
    End Sub

    ''' <summary>a3, viewId and a5 are not used by this picker.</summary>
    Public Function ShowAndReturn(ByRef baseTables As String, ByRef joinCond As String, a3 As String, viewId As String, a5 As Boolean, mode As Integer) As DialogResult
        m_Mode = mode
        For Each c As Control In {cboLeft, cboOp, cboRight, cmdAddJoin, lstJoin, cmdDelJoin}
            ' In mode 2 every join control is hidden and only the table list and the two buttons
            ' remain.
            c.Visible = (mode <> 2)
        Next
        ' The buttons are anchored bottom-right, so shrinking the client area to 204 wide moves
        ' them left with the new edge.
        If mode = 2 Then ClientSize = New Size(204, 327)
        For Each t In gESServer.DataTables()
            ' Each table starts ticked when PubFunc.ItemExists finds it in the comma list
            ' baseTables.
            lstTables.Items.Add(t, PubFunc.ItemExists(t, baseTables, ","))
        Next
        If mode <> 2 AndAlso Not String.IsNullOrEmpty(joinCond) Then
            Dim doc As New XmlDocument
            ' LoadXml throws on text that is not well-formed XML. Every element child of the root
            ' is read as a join whatever its name, and a missing attribute reads as "".
            doc.LoadXml(joinCond)
            For Each j As XmlElement In doc.DocumentElement.ChildNodes.OfType(Of XmlElement)()
                m_Joins.Add({j.GetAttribute("left"), j.GetAttribute("op"), j.GetAttribute("right")})
            Next
        End If
        ' The join field lists start with the fields of the tables ticked from baseTables.
        FillFields(Ticked())
        ShowJoins()
        Dim ret = ShowDialog()
        If ret = DialogResult.OK Then
            Dim tables = Ticked()
            ' The tables come back in list order, for example "Sale,Item".
            baseTables = String.Join(",", tables)
            ' In mode 2 joinCond is left exactly as the caller passed it.
            If mode <> 2 Then
                ' Joins on a table that is no longer ticked are dropped.
                m_Joins.RemoveAll(Function(j) Not tables.Contains(TableOf(j(0)), StringComparer.OrdinalIgnoreCase) OrElse Not tables.Contains(TableOf(j(2)), StringComparer.OrdinalIgnoreCase))
                ' Example: with Sale and Item ticked, Sale.ItemId = Item.Id is kept, while
                ' Sale.CustId = Cust.Id is gone once Cust is unticked; table names compare
                ' case-insensitively. joinCond stays "" when no join survives, not an empty joins
                ' element.
                joinCond = ""
                If m_Joins.Count > 0 Then
                    Dim doc As New XmlDocument
                    doc.AppendChild(doc.CreateElement("joins"))
                    For Each j In m_Joins
                        Dim e = doc.CreateElement("join")
                        e.SetAttribute("left", j(0))
                        e.SetAttribute("op", j(1))
                        e.SetAttribute("right", j(2))
                        doc.DocumentElement.AppendChild(e)
                    Next
                    ' For example <joins><join left="Sale.ItemId" op="=" right="Item.Id"
                    ' /></joins>, with the attribute values escaped by the XmlDocument.
                    joinCond = doc.OuterXml
                End If
            End If
        End If
        Return ret
    End Function

    Private Shared Function TableOf(field As String) As String
        ' The text before the first dot: "Sale.Qty" gives "Sale", and a name without a dot is
        ' returned whole.
        Return field.Split("."c)(0)
    End Function

    ''' <summary>The ticked tables in list order; changed/nowTicked tell of a tick being changed.</summary>
    Private Function Ticked(Optional changed As Integer = -1, Optional nowTicked As Boolean = False) As List(Of String)
        Dim list As New List(Of String)
        For i As Integer = 0 To lstTables.Items.Count - 1
            ' ItemCheck fires before the tick changes, so GetItemChecked still reports the old
            ' state for the changed index; changed and nowTicked supply the new one instead.
            If If(i = changed, nowTicked, lstTables.GetItemChecked(i)) Then list.Add(CStr(lstTables.Items(i)))
        Next
        Return list
    End Function

    ''' <summary>The join field lists offer the fields of the ticked tables.</summary>
    Private Sub FillFields(tables As List(Of String))
        Dim fields = tables.SelectMany(Function(t) gESServer.Columns(t).Select(Function(c) t & "." & c.Key)).ToArray()
        For Each cbo In {cboLeft, cboRight}
            ' Clearing drops any selection in cboLeft and cboRight; the joins already in m_Joins
            ' are not touched.
            cbo.Items.Clear()
            cbo.Items.AddRange(fields)
        Next
    End Sub

    Private Sub ShowJoins()
        lstJoin.Items.Clear()
        For Each j In m_Joins
            ' lstJoin's indices match m_Joins one to one, which cmdDelJoin_Click relies on.
            lstJoin.Items.Add(j(0) & " " & j(1) & " " & j(2))
        Next
    End Sub

    Private Sub lstTables_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles lstTables.ItemCheck
        ' Example: ticking Item while Sale is ticked passes Item's index with True, so the fields
        ' of both tables are offered at once.
        If m_Mode <> 2 Then FillFields(Ticked(e.Index, e.NewValue = CheckState.Checked))
    End Sub

    Private Sub cmdAddJoin_Click(sender As Object, e As EventArgs) Handles cmdAddJoin.Click
        If cboLeft.SelectedItem Is Nothing OrElse cboRight.SelectedItem Is Nothing Then
            ErrorControl.EchoMsg(Lang.Sug("R37057", "请选择关联的两个字段"))
            Return
        End If
        ' The join is stored as its three texts; its display line is rebuilt from m_Joins by
        ' ShowJoins.
        m_Joins.Add({CStr(cboLeft.SelectedItem), CStr(cboOp.SelectedItem), CStr(cboRight.SelectedItem)})
        ShowJoins()
    End Sub

    Private Sub cmdDelJoin_Click(sender As Object, e As EventArgs) Handles cmdDelJoin.Click
        If lstJoin.SelectedIndex < 0 Then Return
        ' Removes the join at the same index in m_Joins, then redraws the list so the indices stay
        ' aligned.
        m_Joins.RemoveAt(lstJoin.SelectedIndex)
        ShowJoins()
    End Sub
End Class
