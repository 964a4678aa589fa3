''' <summary>
''' Edits a data filter as rows of field, operator and value. The fields are the columns of the
''' query Init is given; GetFilter hands back the &lt;conds&gt; XML and a description of it. The
''' operator column shows with the advanced option; without it, new rows compare with "=".
''' </summary>
Public Class uo_DataFilter
    Inherits UserControl

    Friend WithEvents grdConds As New DataGridView With {.Name = "grdConds", .Dock = DockStyle.Fill, .AllowUserToAddRows = True, .RowHeadersWidth = 30}
    Friend WithEvents chkAdv As New CheckBox With {.Name = "chkAdv", .Text = "高级", .Dock = DockStyle.Bottom}
    Private ReadOnly colField As New DataGridViewComboBoxColumn With {.Name = "colField", .HeaderText = "字段", .Width = 260}
    Private ReadOnly colOp As New DataGridViewComboBoxColumn With {.Name = "colOp", .HeaderText = "比较", .Width = 80}
    Private ReadOnly colValue As New DataGridViewTextBoxColumn With {.Name = "colValue", .HeaderText = "值", .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill}

    ''' <summary>
    ''' The operators offered in colOp; GetFilter skips the value type check for "like".
    ''' </summary>
    Private Shared ReadOnly Ops As String() = {"=", "<>", ">", ">=", "<", "<=", "like"}
    ''' <summary>
    ''' Column types of the query given to Init, keyed by name case-insensitively; GetFilter checks
    ''' values against them.
    ''' </summary>
    Private ReadOnly m_Types As New Dictionary(Of String, CLDBCommon.ESDataTypes)(StringComparer.OrdinalIgnoreCase)

    Public Sub New()
        colOp.Items.AddRange(Ops)
        grdConds.Columns.AddRange(colField, colOp, colValue)
        Controls.Add(grdConds)
        Controls.Add(chkAdv)
    End Sub

    Public Sub Init(sql As String, filter As String, filterType As CesEnum_FilterType, adv As Boolean)
        ' Each call starts from scratch, so calling Init again replaces the fields, the types and
        ' the rows.
        m_Types.Clear()
        colField.Items.Clear()
        grdConds.Rows.Clear()
        If Not String.IsNullOrEmpty(sql) Then
            Dim rs As New CLDBCommon.ESRecordset(gESServer, sql)
            For i As Integer = 0 To rs.fieldCount - 1
                m_Types(rs.fieldName(i)) = rs.fieldType(i)
                colField.Items.Add(rs.fieldName(i))
            Next
        End If
        If Not String.IsNullOrEmpty(filter) Then
            Dim xd As New XmlDocument
            xd.LoadXml(filter)
            ' Only the direct cond children of the root are read; each gives one row of f, op and
            ' v.
            For Each c As XmlElement In xd.DocumentElement.SelectNodes("cond")
                Dim f = c.GetAttribute("f"), op = c.GetAttribute("op")
                ' A DataGridViewComboBoxColumn rejects cell values not among its Items, so fields
                ' and operators named only in the filter are added first.
                If Not colField.Items.Contains(f) Then colField.Items.Add(f)
                If Not colOp.Items.Contains(op) Then colOp.Items.Add(op)
                grdConds.Rows.Add(f, op, c.GetAttribute("v"))
            Next
        End If
        chkAdv.Checked = adv
        ' Hiding colOp keeps its values; rows added while it is hidden have no operator, and
        ' GetFilter then uses "=".
        colOp.Visible = adv
    End Sub

    Public Function AdvChecked() As Boolean
        Return chkAdv.Checked
    End Function

    Private Sub chkAdv_CheckedChanged(sender As Object, e As EventArgs) Handles chkAdv.CheckedChanged
        colOp.Visible = chkAdv.Checked
    End Sub

    ''' <summary>The filter of the rows; False (with a message) when a row has no field or a value that does not fit its field.</summary>
    Public Function GetFilter(ByRef filter As String, Optional ByRef filterName As String = "") As Boolean
        ' EndEdit commits a cell still being edited, so its value is read below.
        grdConds.EndEdit()
        Dim xd As New XmlDocument
        Dim conds = xd.AppendChild(xd.CreateElement("conds"))
        Dim desc As New List(Of String)
        For Each r As DataGridViewRow In grdConds.Rows
            If r.IsNewRow Then Continue For
            ' An empty cell holds Nothing and is read as "".
            Dim f = CStr(If(r.Cells(0).Value, "")), op = CStr(If(r.Cells(1).Value, "")), v = CStr(If(r.Cells(2).Value, ""))
            ' A row with neither field nor value is skipped; one with a value but no field is
            ' rejected next.
            If f = "" AndAlso v = "" Then Continue For
            ' On any early False return, filter and filterName keep the values the caller passed.
            If f = "" Then
                ErrorControl.EchoMsg(Lang.Sug("R25422", "请选择条件的字段"))
                Return False
            End If
            If op = "" Then op = "="
            Dim t As CLDBCommon.ESDataTypes = CLDBCommon.ESDataTypes.TP_VARCHAR
            m_Types.TryGetValue(f, t)
            ' Example: an integer field with value "abc" is rejected, but "ab%" with like passes;
            ' an empty value is never checked.
            If v <> "" AndAlso op <> "like" AndAlso ((t = CLDBCommon.ESDataTypes.TP_INT OrElse t = CLDBCommon.ESDataTypes.TP_NUMERIC) AndAlso Not IsNumeric(v) OrElse
                                                     t = CLDBCommon.ESDataTypes.TP_DATETIME AndAlso Not IsDate(v)) Then
                ErrorControl.EchoMsg(ErrorControl.GetErrMsg(Lang.Sug("R25423", "字段 @ 的值 @ 无效"), f, v))
                Return False
            End If
            Dim c = DirectCast(conds.AppendChild(xd.CreateElement("cond")), XmlElement)
            c.SetAttribute("f", f)
            c.SetAttribute("op", op)
            c.SetAttribute("v", v)
            desc.Add(f & " " & op & " " & v)
        Next
        ' With no conditions the filter is "" rather than an empty conds element; otherwise, for
        ' example, <conds><cond f="Qty" op="=" v="5" /></conds>, with filterName "Qty = 5" and
        ' several rows joined by " AND ".
        filter = If(conds.HasChildNodes, xd.DocumentElement.OuterXml, "")
        filterName = String.Join(" AND ", desc)
        Return True
    End Function
End Class
