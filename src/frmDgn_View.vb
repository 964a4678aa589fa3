' Provides the dialog for creating or editing a stored view, in one of three modes: simple (source
' tables, join condition, filter, field expressions), composite (several tables, each with its own
' filter and a column of mapped fields), or a typed SQL statement. ShowAndReturn seeds the id,
' name and class before showing the form modally, and Load then fetches the view into m_RptView
' and fills the controls. The buttons edit m_RptView and its text mirrors (m_cnViewTables,
' m_cnViewJoinCond, mSelFilter, mSelExps), and SetSelDsView renders those mirrors into the
' description box. OK and Save As both run Verify first, copy the control state into m_RptView,
' and then persist it. In composite mode each grdFields cell Tag carries a UnionDefineFld, and
' ColIdx_Type marks the result-name column that follows the table columns.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml
Imports Ocx11

Friend Class frmDgn_View
    Inherits BaseDialogForm
    ''' <summary>
    ''' Column indexes passed to get_Text and set_Text on grdFilter. They start at 1, so the two
    ''' columns added in Load are addressed as 1 (table name) and 2 (filter expression).
    ''' </summary>
    Private Enum GrdFilterCol
        Name = 1 'grdFilter
        Exp = 2 'grdFilter
    End Enum

    ''' <summary>
    ''' Id of the view being edited, where 0 means a new view. After a successful save it holds the
    ''' id that SaveView assigned.
    ''' </summary>
    Private nid As Integer
    Private m_Name As String
    Private m_RptView As New ESDBView
    Private m_rvRep As New ESDBViewRepo
    ''' <summary>
    ''' Source table list from m_RptView.BaseTables, kept as plain text for the description box.
    ''' </summary>
    Private m_cnViewTables As String '数据源
    ''' <summary>
    ''' Readable form of the JoinCond XML: each condition is written as left, op and right, and the
    ''' conditions are joined with " and ".
    ''' </summary>
    Private m_cnViewJoinCond As String '关联条件
    Private mSelFilter As String '筛选条件
    ''' <summary>
    ''' Selected output fields as lines of the form "Name=Expr" separated by CRLF. Verify also
    ''' treats an empty value as "no fields chosen" in simple mode.
    ''' </summary>
    Private mSelExps As String '结果数据
    ''' <summary>
    ''' Ensures that the first mode change draws the description once. Later redraws come from the
    ''' buttons that change the view.
    ''' </summary>
    Private LoadIsCmplt As Boolean
    Private m_ClassId As Integer '分类Id
    Private m_ClassFullName As String '分类名称
    ''' <summary>
    ''' Set only by the class picker, and only ever to True. ShowAndReturn hands it back to the
    ''' caller.
    ''' </summary>
    Private m_SetAcl As Boolean = False '是否设置了设计者权限
    ''' <summary>
    ''' Stays False while Load sets chkNotAddRcIdRel, so its warning appears only for user clicks.
    ''' Load sets it True at the end.
    ''' </summary>
    Private ignoreJoinCond As Boolean = False
    Private expWrapper As New cExpressionWrapper
    ''' <summary>
    ''' Cache of table metadata keyed by table name, filled by SetTableDic. The composite-mode paste
    ''' and auto-fill code use it to match field names.
    ''' </summary>
    Private m_mDicTables As ESDBTables

    ''' <summary>
    ''' The b argument enables OK (False gives a read-only view). The id and name are written back
    ''' only when the result is OK, but setACL is written back on every close.
    ''' </summary>
    Public Function ShowAndReturn(ByRef id As Integer, ByRef sName As String, Optional ByVal b As Boolean = True, _
    Optional ByVal classId As Integer = 0, Optional ByRef setACL As Boolean = False) As DialogResult
        '视图id,视图名称
        nid = id
        m_Name = sName
        cmdOK.Enabled = b
        m_ClassId = classId

        ' A class id of 0 means no class, so the text box is left blank instead of querying the
        ' class repository.
        If m_ClassId <> 0 Then
            Dim vcRep As New ESViewClassRepo, vc As ESViewClassItem
            vcRep.Connect(gESServer, "", "")
            vc = vcRep.GetOne(m_ClassId)
            m_ClassFullName = vc.FullName
        Else
            m_ClassFullName = ""
        End If
        txtClass.Text = m_ClassFullName

        ' Load runs inside ShowDialog, so nid and m_ClassId must already be set at this point.
        ShowAndReturn = Me.ShowDialog()
        If ShowAndReturn = DialogResult.OK Then
            id = nid
            sName = m_Name
        End If
        setACL = m_SetAcl
    End Function

    ''' <summary>
    ''' Switches the definition mode by attaching only the matching page to the tab control Stab.
    ''' Index 0 uses P0 (simple), 1 uses P00 (composite) and 2 uses P1 (SQL). Index 2 exists only
    ''' when Load added the SQL item.
    ''' </summary>
    Private Sub cboDirectSql_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDirectSql.SelectedIndexChanged
        If cboDirectSql.SelectedIndex = 0 Then    ''简单定义
            Me.P0.Parent = Stab
            P00.Parent = Nothing
            Me.P1.Parent = Nothing
        ElseIf cboDirectSql.SelectedIndex = 1 Then
            Me.P0.Parent = Nothing
            P00.Parent = Stab
            Me.P1.Parent = Nothing
        ElseIf cboDirectSql.SelectedIndex = 2 Then
            Me.P0.Parent = Nothing
            P00.Parent = Nothing
            Me.P1.Parent = Stab
        End If
        ' Detaching and reattaching P2 and P3 puts them back at the end of the tab page
        ' collection, so they always follow the mode page.
        P2.Parent = Nothing
        P2.Parent = Stab
        P3.Parent = Nothing
        P3.Parent = Stab
        ' Mono shows a page only when the index changes, so it passes through -1 first.
        Stab.SelectedIndex = -1
        Stab.SelectedIndex = 0
        ' On the first mode change (the one Load triggers) the description is drawn from the
        ' mirrors Load just filled.
        If Stab.SelectedIndex = 0 And LoadIsCmplt = False Then
            SetSelDsView()
            LoadIsCmplt = True
        End If
        ' Only simple mode uses chkDistinct. Composite mode has its own chkDistinct2.
        chkDistinct.Enabled = (cboDirectSql.SelectedIndex = 0)
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' Opens the boolean expression editor on the current filter, scoped to the view's source
    ''' tables, then stores the result in both m_RptView.Filter and mSelFilter and redraws the
    ''' description.
    ''' </summary>
    Private Sub cmdFilter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFilter.Click
        On Error GoTo Err_Handle
        ' A filter cannot be edited before any source table is chosen. The raised error goes to
        ' Err_Handle, which shows it.
        If m_RptView.BaseTables = "" Then
            Err.Raise(37033, , R("R37033", "来源数据表不能为空。"))
        End If
        Dim expStr As String = m_RptView.Filter
        Call ShowExpEditor(expStr, False, Enum_ExpDataType.Enum_ExpDataType_Boolean, Enum_esExpUseFor.Enum_esExpUseFor_FilterCond, Enum_ExpDataType.Enum_ExpDataType_Boolean, m_RptView.BaseTables, "", "", False, 0, "", "")
        mSelFilter = expStr
        m_RptView.Filter = expStr
        SetSelDsView()
Err_Exit:
        Exit Sub
Err_Handle:
        ErrorControl.EchoError(Err.Number, Err.Description, Me.Text, True, 0)
        Resume Err_Exit
    End Sub
    ''' <summary>
    ''' The field picker edits m_RptView.Fields directly. On OK, mSelExps is rebuilt from those
    ''' fields and the description is redrawn.
    ''' </summary>
    Private Sub cmdFlds_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFlds.Click
        On Error GoTo err
        If m_RptView.BaseTables = "" Then
            Err.Raise(37033, , R("R37033", "来源数据表不能为空。"))
        End If

        Dim frmSel As New frmDgn_SelectViewFlds

        If frmSel.ShowAndReturn(m_RptView) = System.Windows.Forms.DialogResult.OK Then
            ' SetDsFlds returns False when the picker left no fields or failed. In that case the
            ' description is not redrawn.
            If (Not SetDsFlds()) Then
                Exit Sub
            End If
            SetSelDsView()
        End If

exit_Handle:
        frmSel = Nothing
        Exit Sub

err:
        ErrorControl.EchoError(Err.Number, Err.Description, Me.Text, True, 0)
        Resume exit_Handle
    End Sub

    ''' <summary>
    ''' Rebuilds mSelExps from m_RptView.Fields in field order. For example, fields A = T.a and B =
    ''' T.b give "A=T.a" CRLF "B=T.b". It returns False with mSelExps empty when there are no
    ''' fields.
    ''' </summary>
    Private Function SetDsFlds() As Boolean
        On Error GoTo Err_Handle
        SetDsFlds = False
        mSelExps = ""
        Dim fld As ESDBField

        Dim i As Integer
        Dim cnt As Integer = m_RptView.Fields.Count
        If cnt = 0 Then
            Exit Function
        End If
        For i = 0 To cnt - 1
            fld = m_RptView.Fields.Item(i)
            If mSelExps = "" Then
                mSelExps = fld.Name & "=" & fld.Expr
            Else
                mSelExps = mSelExps & vbCrLf & fld.Name & "=" & fld.Expr
            End If
            fld = Nothing
        Next
        SetDsFlds = True
Err_Exit:
        Exit Function
Err_Handle:
        SetDsFlds = False
        ErrorControl.EchoError(Err.Number, Err.Description, Me.Text, True, 0)
        Resume Err_Exit
    End Function

    ''' <summary>
    ''' Save for the current mode. Verify must pass first, and the On Error handler is set only
    ''' after it, so Verify's own failures are reported by Verify itself.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        '保存
        If Not Verify() Then Exit Sub
        On Error GoTo Err_Handle
        Dim savetype As String
        savetype = ""
        With m_RptView
            ' The combo index is stored directly as DefineType, so item order (simple, composite,
            ' SQL) must match CESEnum_ViewDefineType.
            .DefineType = cboDirectSql.SelectedIndex
            .Remark = txtRemark.Text

            ' Simple mode stores the rendered description text and clears any SQL. SQL mode clears
            ' every simple-mode property, so only SelectStmt remains.
            If .DefineType = CESEnum_ViewDefineType.CESEnum_ViewDefineType_Easy Then
                .Description = txtDesc.Text
                .SelectStmt = ""
            ElseIf .DefineType = CESEnum_ViewDefineType.CESEnum_ViewDefineType_Union Then
                SaveUnionDefine()

            Else
                .SelectStmt = txtSql.Text
                .BaseTables = ""
                .Description = ""
                .Filter = ""
                .JoinCond = ""
            End If
            .Name = txtName.Text
            .ClassId = Me.m_ClassId

            Dim acls As String
            Dim idx As Integer
            ' The current user is always the first authorised designer, followed by each checked
            ' row's id from column 2. For example, user 5 with rows 7 and 9 checked gives "5,7,9".
            ' Rows with a blank name are skipped.
            acls = CStr(gESServer.loginInfo.userId)
            For idx = 0 To grdAcl.RowCount - 1
                If grdAcl.get_Text(idx, 1) <> "" Then
                    If grdAcl.get_Checked(idx) Then
                        acls = acls + "," + grdAcl.get_Text(idx, 2)
                    End If
                End If
            Next
            .AuthDesigners = acls

            If .DefineType = CESEnum_ViewDefineType.CESEnum_ViewDefineType_Union Then
                .UseIsNull = chkUseIsNull2.Checked
                .IsDistinct = chkDistinct2.Checked
            Else
                .UseIsNull = chkUseIsNull.Checked
                ' A disabled distinct box counts as unchecked, whatever its check state.
                .IsDistinct = ((chkDistinct.Enabled) AndAlso (chkDistinct.Checked))
            End If
            .NotAddRcIdRel = chkNotAddRcIdRel.Checked
        End With

        Dim m_cnView As New cESM
        m_cnView.Connect(gESServer, "", "")
        ' A failed save raises the repository's error. The handler shows it and the dialog stays
        ' open with its edits.
        If Not m_cnView.SaveView(m_RptView) Then Err.Raise(m_cnView.ErrNumber, , m_cnView.ErrDescription)
        ' New views only get their id from SaveView, so nid is read back here for ShowAndReturn.
        nid = m_RptView.Id
        m_Name = txtName.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
Err_Exit:
        Exit Sub
Err_Handle:
        ErrorControl.EchoError(Err.Number, Err.Description, Me.Text, True, 0)
        Resume Err_Exit
    End Sub

    ''' <summary>
    ''' Builds m_RptView.UnionDefine from the composite-mode grids. Each grdFilter row becomes one
    ''' table with its filter, and takes one UnionDefineFld per grdFields row from the column named
    ''' after that table. The result-name column becomes the view's field list.
    ''' </summary>
    Private Sub SaveUnionDefine()
        Dim DsNo As Integer = 0
        Dim n As Integer
        Dim fld As ESDBField, flds As ESDBFields
        Dim tbls As String
        tbls = ""

        Dim u As New UnionDefine
        Dim t As UnionDefineTab
        Dim f As UnionDefineFld

        Dim colidx As Integer
        For DsNo = 0 To Me.grdFilter.RowCount - 1
            t = New UnionDefineTab
            t.Name = grdFilter.get_Text(DsNo, GrdFilterCol.Name)
            t.Filter = grdFilter.get_Text(DsNo, GrdFilterCol.Exp)

            ' Table columns are named after their table when they are inserted, so the name lookup
            ' finds this table's column.
            colidx = grdFields.Columns.Item(t.Name).Index
            For n = 0 To Me.grdFields.RowCount - 1
                ' A cell whose Tag was cleared contributes Nothing. This keeps each table's field
                ' list the same length as the row count.
                f = CType(grdFields.Rows(n).Cells(colidx).Tag, UnionDefineFld)
                t.Flds.Add(f)
            Next
            u.Tables.Add(t)
            ' BaseTables is built as a comma list of the table names in grdFilter order.
            PubFunc.AppItemToList(t.Name, tbls, ",", False)
        Next
        m_RptView.UnionDefine = u
        m_RptView.BaseTables = tbls

        flds = New ESDBFields
        Dim flddName As String
        flddName = ""
        For n = 0 To grdFields.RowCount - 1
            ' For rows loaded from an existing view, LoadUnionDefine stored the original field
            ' name in this Tag, so the existing ESDBField is reused and renamed. Rows added later
            ' have no Tag and get a new field.
            If grdFields.Rows(n).Cells(ColIdx_Type).Tag Is Nothing Then
                flddName = ""
            Else
                flddName = grdFields.Rows(n).Cells(ColIdx_Type).Tag.ToString()
            End If
            If flddName = "" Then
                fld = New ESDBField
            Else
                fld = m_RptView.Fields.Item(flddName)
            End If
            With fld
                ' The result name is trimmed and also stored bracketed as RealName. For example,
                ' "Amount" gives "[Amount]".
                .Name = Sys.TrimStr(grdFields.get_Text(n, ColIdx_Type), "")
                .RealName = "[" & .Name & "]"
                ' The field type comes from the first table column's UnionDefineFld and is read
                ' late-bound. No records the row position.
                .BaseType = grdFields.Rows(n).Cells(1).Tag.BaseType
                .No = n
            End With
            flds.Add(fld)
        Next
        m_RptView.Fields = flds
    End Sub

    ''' <summary>
    ''' Checks the form before saving and reports the first problem through Err_Handle. The name is
    ''' trimmed in place, must be a valid name, and must not clash with another view unless it is
    ''' unchanged from the loaded one. The remaining checks depend on the mode.
    ''' </summary>
    Private Function Verify() As Boolean
        On Error GoTo Err_Handle
        Verify = False
        txtName.Text = Sys.TrimStr(txtName.Text, "")
        If txtName.Text = "" Then Err.Raise(37017, , R("R37017", "请输入视图名称"))
        Dim estr As String = ""
        If Not Sys.isAvlbStdName(txtName.Text, estr) Then
            txtName.Focus()
            Err.Raise(-1, , estr)
        End If
        If m_RptView.Name <> txtName.Text Then
            If ViewExists(txtName.Text) Then
                txtName.Focus()
                Err.Raise(-1, , ErrorControl.GetErrMsg(R("R37036"), txtName.Text))
            End If
        End If

        ' Simple mode needs at least one output field, which means a non-empty mSelExps, and a
        ' non-empty description.
        If cboDirectSql.SelectedIndex = 0 And mSelExps = "" Then Err.Raise(37031, , R("R37031"))
        If cboDirectSql.SelectedIndex = 0 Then
            If txtDesc.Text = "" Then Err.Raise(37018, , R("R37018"))
        ElseIf cboDirectSql.SelectedIndex = 1 Then
            ' Composite mode needs source tables and at least one grdFields row.
            If String.IsNullOrEmpty(txtDs.Text) Then
                txtDs.Focus()
                Err.Raise(-1, , R("R37042", "请选择数据源"))
            End If
            If grdFields.RowCount = 0 Then
                Err.Raise(-1, , R("R37043", "请添加结果数据"))
            End If

            Dim dsName As String
            dsName = ""
            Dim i As Integer, j As Integer
            Dim v As String
            For i = 0 To grdFields.RowCount - 1
                ' For each row, j covers every table column and finally the result-name column. An
                ' empty cell there is reported as a missing result name, and an empty cell
                ' anywhere else as a missing expression.
                For j = 1 To ColIdx_Type
                    v = grdFields.get_Text(i, j)
                    ' Line breaks become spaces and the text is trimmed, so a cell holding only
                    ' whitespace counts as empty.
                    v = Trim(Replace(v, vbCrLf, " "))

                    If String.IsNullOrEmpty(v) Then
                        grdFields.CurrentCell = grdFields.Rows(i).Cells(j)
                        grdFields.Focus()
                        If j = ColIdx_Type Then
                            Err.Raise(-1, , R("R37044", "请填写结果集名称"))
                        Else
                            Err.Raise(-1, , R("R37045", "请添加表达式"))
                        End If
                    Else
                        If j = ColIdx_Type Then
                            ' dsName collects the result names accepted so far. For example, rows
                            ' "Qty" and "Qty" fail on the second row and focus moves to that cell.
                            If PubFunc.ItemExists(v, dsName, ",") Then
                                grdFields.CurrentCell = grdFields.Rows(i).Cells(j)
                                grdFields.Focus()
                                Err.Raise(-1, , ErrorControl.GetErrMsg(R("37046", "结果集名称 @ 重复，请重新输入"), v))
                            End If

                            estr = ""
                            If Not Sys.isAvlbFldName(v, estr) Then
                                grdFields.CurrentCell = grdFields.Rows(i).Cells(j)
                                grdFields.Focus()
                                Err.Raise(-1, , estr)
                            End If
                            PubFunc.AppItemToList(v, dsName, ",", False)
                        End If
                    End If
                Next

            Next
        Else
            ' SQL mode needs non-empty text that the repository's VerifySelectSql accepts. The
            ' repository's error description is added to the message.
            If txtSql.Text = "" Then Err.Raise(37019, , R("R37019"))
            If Not m_rvRep.VerifySelectSql(Trim(txtSql.Text)) Then
                Err.Raise(37032, , R("R37032") & vbCrLf & m_rvRep.ErrDescription)
            End If
        End If
        Verify = True
Err_Exit:
        Exit Function
Err_Handle:
        Verify = False
        ErrorControl.EchoError(Err.Number, Err.Description, Me.Text, True, 0)
        Resume Err_Exit
    End Function

    ''' <summary>
    ''' The table picker edits m_RptView.BaseTables and JoinCond by reference. It receives the view
    ''' id, or an empty string for a new view.
    ''' </summary>
    Private Sub cmdSelTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelTable.Click
        On Error GoTo err
        Dim frmSel As New frmDgn_SelectTable
        Dim fSqlInfo As New XmlDocument
        Dim oldds As String = m_RptView.BaseTables
        If frmSel.ShowAndReturn(m_RptView.BaseTables, m_RptView.JoinCond, "", CStr(IIf(m_RptView.Id = 0, "", m_RptView.Id.ToString())), True, 0) = System.Windows.Forms.DialogResult.OK Then
            m_cnViewTables = m_RptView.BaseTables
            ' Clearing every table also clears the filter and all output fields, because they can
            ' no longer refer to anything.
            If String.IsNullOrEmpty(m_cnViewTables) Then
                mSelFilter = ""
                m_RptView.Filter = ""
                mSelExps = ""
                m_RptView.Fields.Clear()
            End If
            m_cnViewJoinCond = ""
            If m_RptView.JoinCond <> "" Then
                ' Each child element of the join XML adds its left, op and right attributes. For
                ' example, left="A.id" op="=" right="B.aid" gives "A.id=B.aid", and further
                ' conditions are joined with " and ".
                fSqlInfo.LoadXml(m_RptView.JoinCond)
                Dim ane As XmlElement
                Dim cln As XmlElement
                ane = fSqlInfo.DocumentElement
                Dim enm As System.Collections.IEnumerator
                enm = ane.ChildNodes.GetEnumerator
                While enm.MoveNext
                    cln = CType(enm.Current, System.Xml.XmlElement)
                    If m_cnViewJoinCond = "" Then
                        m_cnViewJoinCond = cln.GetAttribute("left") & cln.GetAttribute("op") & cln.GetAttribute("right")
                    Else
                        m_cnViewJoinCond = m_cnViewJoinCond & " and " & _
                        cln.GetAttribute("left") & cln.GetAttribute("op") & cln.GetAttribute("right")
                    End If
                End While
            End If

            ' The old set minus the new set gives the tables that were removed, and only those are
            ' cut from the filter and fields. A first selection (old list empty) cuts nothing.
            If Not oldds = "" And Not oldds = m_cnViewTables Then
                Dim cutDs As String
                cutDs = PubFunc.SetMinus(oldds, m_cnViewTables, ",")
                CutoffDs(cutDs)
            End If
            SetSelDsView()
        End If
exit_Handle:
        fSqlInfo = Nothing
        frmSel = Nothing
        Exit Sub

err:
        ErrorControl.EchoError(Err.Number, Err.Description, Me.Text, True, 0)
        Resume exit_Handle
    End Sub

    ''' <summary>
    ''' Removes references to the comma-separated tables in vNames. The expression wrapper strips
    ''' them from the filter, and any output field whose expression names one of the tables is
    ''' dropped.
    ''' </summary>
    Private Sub CutoffDs(ByVal vNames As String)
        On Error GoTo err
        If vNames = "" Then Exit Sub
        '截除筛选条件
        If m_RptView.Filter <> "" Then
            Dim w As cExpressionWrapper
            Dim exp As String
            w = New cExpressionWrapper
            exp = m_RptView.Filter
            w.Conn(gESServer)
            w.removeDt(vNames, exp, Enum_ExpDataType.Enum_ExpDataType_Boolean)
            m_RptView.Filter = exp
            mSelFilter = m_RptView.Filter
            w = Nothing
        End If

        '截除表达式
        If mSelExps <> "" Then
            Dim fn() As String
            fn = Split(vNames, ",")
            Dim n1 As Short
            For n As Short = 0 To fn.Length - 1
                Dim dtName As String
                Dim v1 As String
                Dim fld As ESDBField
                ' The dots on both sides stop partial matches. For table Orders, ".Orders.Qty"
                ' contains ".Orders.", but ".MyOrders.Qty" does not. Option Compare Text makes the
                ' match case-insensitive.
                dtName = "." & fn(n) & "."
                n1 = m_RptView.Fields.Count - 1
                ' The loop walks backwards so RemoveAt does not shift fields that have not been
                ' checked yet.
                Do Until n1 < 0
                    fld = m_RptView.Fields.Item(n1)
                    v1 = "." & fld.Expr
                    If InStr(v1, dtName, CompareMethod.Text) <> 0 Then
                        m_RptView.Fields.RemoveAt(n1)
                    End If
                    n1 = n1 - 1
                Loop
            Next
            ' mSelExps is rebuilt from the remaining fields so the description matches them.
            SetDsFlds()
        End If

Exit_err:
        Exit Sub
err:
        ErrorControl.EchoError(Err.Number, Err.Description, Me.Text, True, 0)
        Resume Exit_err
    End Sub

    ''' <summary>
    ''' Sets up the grids and the mode list, then loads the view. A new view starts in simple mode,
    ''' and an existing one is fetched by nid and its mode data is spread into the controls and
    ''' mirrors. Finally the expression wrapper used by composite-mode paste is prepared.
    ''' </summary>
    Private Sub frmDgn_View_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        On Error GoTo err

        With grdAcl
            .ClearCols()
            .AddCol(R("R37012", "设计者"), 200, 0, 0, DataGridViewContentAlignment.MiddleCenter, -1, DataGridViewColumnSortMode.Automatic, False, True, False, "", DataGridViewImageCellLayout.Normal, False, 0)
            .AddCol("id", 0, 0, 0, DataGridViewContentAlignment.MiddleCenter, -1, DataGridViewColumnSortMode.Automatic, False, True, False, "", DataGridViewImageCellLayout.Normal, False, 0)
            .RowCount = 0
        End With
        With grdFilter
            .ClearCols()
            .AddCol(R("R59917", "表名"), 120, 0, 0, DataGridViewContentAlignment.MiddleCenter, -1, DataGridViewColumnSortMode.Automatic, False, True, False, "", DataGridViewImageCellLayout.Normal, False, 0)
            .AddCol(R("R25421", "筛选条件"), 300, 4, 0, DataGridViewContentAlignment.MiddleCenter, -1, DataGridViewColumnSortMode.Automatic, False, True, False, "", DataGridViewImageCellLayout.Normal, False, 0)
            .RowCount = 0
            .ChkMultiSelect = False
        End With

        With grdFields
            .ClearCols()
            .AddCol(R("R37047", "结果集"), 120, Ocx11.MyGrid.CESEnum_GridColEditStyle.enumtext, 0, DataGridViewContentAlignment.MiddleCenter, -1, DataGridViewColumnSortMode.Automatic, False, True, False, "", DataGridViewImageCellLayout.Normal, False, 0)
            .RowCount = 0
        End With

        With cboDirectSql
            .Clear()
            .Items.Add(New Ocx11.CboItem(R("R37048", "简单")))
            .Items.Add(New Ocx11.CboItem(R("R37049", "复合")))
            ' The SQL mode item, index 2, is offered only when the DirectSql setting is on.
            If gESConf.DirectSql Then .Items.Add(New Ocx11.CboItem(R("R37035", "直接输入SQL语句")))

        End With

        m_rvRep.Connect(gESServer, "", "")
        Dim fSqlInfo As New XmlDocument

        If nid = 0 Then
            ' Selecting index 0 raises the mode-change handler, which shows the simple page and
            ' the first description. Save As is disabled because nothing exists yet to copy.
            cboDirectSql.SelectedIndex = 0
            cmdSaveAs.Enabled = False
        Else
            m_RptView = m_rvRep.GetOne(nid)
            ' GetOne returns Nothing when the view cannot be loaded, and the repository's error is
            ' raised.
            If m_RptView Is Nothing Then Err.Raise(m_rvRep.ErrNumber, , m_rvRep.ErrDescription)
            With m_RptView
                txtName.Text = .Name
                m_Name = .Name
                Me.txtRemark.Text = .Remark

                If .DefineType = CESEnum_ViewDefineType.CESEnum_ViewDefineType_DirectSql Then
                    txtSql.Text = .SelectStmt
                ElseIf .DefineType = CESEnum_ViewDefineType.CESEnum_ViewDefineType_Union Then
                    LoadUnionDefine()
                Else
                    txtDesc.Text = .Description
                    m_cnViewTables = .BaseTables
                    mSelFilter = .Filter

                    m_cnViewJoinCond = ""
                    If .JoinCond <> "" Then
                        fSqlInfo.LoadXml(.JoinCond)
                        Dim ane As XmlElement
                        Dim cln As XmlElement
                        ane = fSqlInfo.DocumentElement
                        Dim enm As System.Collections.IEnumerator
                        enm = ane.ChildNodes.GetEnumerator
                        While enm.MoveNext
                            cln = CType(enm.Current, System.Xml.XmlElement)
                            If m_cnViewJoinCond = "" Then
                                m_cnViewJoinCond = cln.GetAttribute("left") & cln.GetAttribute("op") & cln.GetAttribute("right")
                            Else
                                m_cnViewJoinCond = m_cnViewJoinCond & " and " & _
                                cln.GetAttribute("left") & cln.GetAttribute("op") & cln.GetAttribute("right")
                            End If
                        End While
                    End If

                    Dim cnt As Integer = .Fields.Count
                    Dim fld As ESDBField

                    If cnt > 0 Then
                        Dim i As Integer
                        For i = 0 To cnt - 1
                            fld = m_RptView.Fields.Item(i)
                            If mSelExps = "" Then
                                mSelExps = fld.Name & "=" & fld.Expr
                            Else
                                mSelExps = mSelExps & vbCrLf & fld.Name & "=" & fld.Expr
                            End If
                        Next
                    End If
                End If
                ' The mode is selected only after the mirrors are filled, so the change handler
                ' draws their contents.
                cboDirectSql.SelectedIndex = .DefineType
                If .DefineType = CESEnum_ViewDefineType.CESEnum_ViewDefineType_Union Then
                    chkUseIsNull2.Checked = .UseIsNull
                    chkDistinct2.Checked = .IsDistinct

                Else
                    chkUseIsNull.Checked = .UseIsNull
                    chkDistinct.Enabled = (cboDirectSql.SelectedIndex = 0)
                    chkDistinct.Checked = ((chkDistinct.Enabled) AndAlso (.IsDistinct))
                End If
                chkNotAddRcIdRel.Checked = .NotAddRcIdRel
            End With
        End If
        SetSelUsers()
        ' From here on, checking chkNotAddRcIdRel shows its warning. It was set above without one.
        ignoreJoinCond = True

        expWrapper.Conn(gESServer)
        Dim optionExists As CESType_ExpOptionExists
        ' Only the report data-table and system-variable option is enabled for expressions
        ' verified through expWrapper.
        optionExists.hasDT_SysVar_Rep = True
        optionExists.hasInputVar = False
        optionExists.hasSysVar_Rep = False
        optionExists.hasSysVar_User = False
        expWrapper.expOptionExists = optionExists

        If expWrapper.ErrNumber <> 0 Then Err.Raise(expWrapper.ErrNumber, , expWrapper.ErrDescription)
Exit_err:
        fSqlInfo = Nothing
        Exit Sub
err:
        ' Any load failure disables OK, so a half-loaded view cannot be saved over the stored one.
        cmdOK.Enabled = False
        ErrorControl.EchoError(Err.Number, Err.Description, Me.Text, True, 0)
        Resume Exit_err
    End Sub

    ''' <summary>
    ''' Lists every selectable designer except the current user, who is added automatically on save.
    ''' A row is checked when its id appears in AuthDesigners.
    ''' </summary>
    Private Sub SetSelUsers()
        On Error GoTo err
        Dim users As ESUsers
        users = getSelableUsers()
        If users.Count = 0 Then
            Exit Sub
        End If
        Dim i As Integer
        For i = 0 To users.Count - 1
            If users.Item(i).Id <> gESServer.loginInfo.userId Then
                grdAcl.RowCount = grdAcl.RowCount + 1
                grdAcl.SetRow(grdAcl.RowCount - 1, New Object() {users.Item(i).Name, users.Item(i).Id})

                ' Both sides are wrapped in commas so ids only match whole items. For example,
                ' ",12,3," contains ",3," but not ",1,".
                If InStr("," & m_RptView.AuthDesigners & ",", "," & users.Item(i).Id & ",") > 0 Then
                    grdAcl.set_Checked(grdAcl.RowCount - 1, True)
                End If
            End If
        Next

Exit_Handle:
        users = Nothing
        Exit Sub
err:
        ErrorControl.EchoError(Err.Number, Err.Description, Me.Text, True, 0)
        Resume Exit_Handle
    End Sub

    ''' <summary>
    ''' Renders the mirrors as plain text into txtDesc, and builds a "desc" XML element with one
    ''' "rgb" child per shown segment. Tables and join condition are red, the filter green and the
    ''' expressions blue. Each child's txt is the segment with its angle brackets, as it appears in
    ''' the text.
    ''' </summary>
    Private Sub SetSelDsView()
        On Error GoTo err
        Dim fSqlInfo As New XmlDocument
        Dim strtobuild As String
        Dim eln As XmlElement
        strtobuild = ""

        eln = fSqlInfo.CreateElement("desc")
        If m_cnViewTables <> "" Then
            strtobuild = R("R37013", "数据源:") & "<" & m_cnViewTables & ">"
            Dim r1 As XmlElement
            r1 = fSqlInfo.CreateElement("rgb")
            r1.SetAttribute("txt", "<" & m_cnViewTables & ">")
            r1.SetAttribute("r", 255)
            r1.SetAttribute("g", 0)
            r1.SetAttribute("b", 0)
            eln.AppendChild(r1)
            r1 = Nothing
        End If

        If m_cnViewJoinCond <> "" Then
            strtobuild = strtobuild & vbCrLf & R("R37014", "关联条件:") & "<" & m_cnViewJoinCond & ">"
            Dim r2 As XmlElement
            r2 = fSqlInfo.CreateElement("rgb")
            r2.SetAttribute("txt", "<" & m_cnViewJoinCond & ">")
            r2.SetAttribute("r", 255)
            r2.SetAttribute("g", 0)
            r2.SetAttribute("b", 0)
            eln.AppendChild(r2)

            r2 = Nothing
        End If

        If mSelFilter <> "" Then
            strtobuild = strtobuild & vbCrLf & R("R37015", "筛选条件:") & "<" & mSelFilter & ">"
            Dim r3 As XmlElement
            r3 = fSqlInfo.CreateElement("rgb")
            r3.SetAttribute("txt", "<" & mSelFilter & ">")
            r3.SetAttribute("r", 0)
            r3.SetAttribute("g", 128)
            r3.SetAttribute("b", 0)
            eln.AppendChild(r3)
            r3 = Nothing
        End If
        If mSelExps <> "" Then
            strtobuild = strtobuild & vbCrLf & R("R37016", "结果数据:") & vbCrLf & "<" & mSelExps & ">"
            Dim r4 As XmlElement
            r4 = fSqlInfo.CreateElement("rgb")
            r4.SetAttribute("txt", "<" & mSelExps & ">")
            r4.SetAttribute("r", 0)
            r4.SetAttribute("g", 0)
            r4.SetAttribute("b", 192)
            eln.AppendChild(r4)
            r4 = Nothing
        End If
        ' The plain text is set first. The same text then becomes the XML's txt attribute before
        ' SetRichText gets the XML.
        txtDesc.Text = strtobuild
        eln.SetAttribute("txt", strtobuild)

        SetRichText(txtDesc, eln.OuterXml)
Exit_Handle:
        fSqlInfo = Nothing
        eln = Nothing
        Exit Sub
err:
        ErrorControl.EchoError(Err.Number, Err.Description, Me.Text & Err.Source, True, 0)
        Resume Exit_Handle
    End Sub

    ''' <summary>
    ''' Copies the current definition to a new view under a name the user enters, suggested as the
    ''' current name plus "_1" (for example "Sales" gives "Sales_1"). The copy goes through CopyNew,
    ''' and nid and m_Name are not changed, so the caller gets back the original id and name with
    ''' OK.
    ''' </summary>
    Private Sub cmdSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveAs.Click
        If Not Verify() Then Exit Sub

        Dim frmQuery As New FrmPubInput
        On Error GoTo err
        Dim vn As String
        Dim rc As Integer

        vn = m_Name & "_1"
        rc = frmQuery.ShowAndReturn(R(CStr(37038)), R(CStr(37037)), vn, "", False, False)
        If rc <> DialogResult.OK Then Exit Sub
        ' An empty name skips the save, and the dialog stays open.
        If vn <> "" Then
            If ViewExists(vn) Then Err.Raise(-1, , ErrorControl.GetErrMsg(R("R37036"), vn))
            Dim i As Integer
            Dim acls As String

            acls = ""
            With m_RptView
                .DefineType = Me.cboDirectSql.SelectedIndex
                .Remark = txtRemark.Text
                .ClassId = Me.m_ClassId
                If .DefineType = CESEnum_ViewDefineType.CESEnum_ViewDefineType_Easy Then
                    .Description = txtDesc.Text
                    .SelectStmt = ""
                ElseIf .DefineType = CESEnum_ViewDefineType.CESEnum_ViewDefineType_Union Then
                    SaveUnionDefine()
                Else
                    .SelectStmt = txtSql.Text
                    .BaseTables = ""
                    .Description = ""
                    .Filter = ""
                    .JoinCond = ""
                End If

                acls = CStr(gESServer.loginInfo.userId)
                For i = 0 To grdAcl.RowCount - 1
                    If grdAcl.get_Text(i, 1) <> "" Then
                        If grdAcl.get_Checked(i) Then
                            acls = acls & "," & grdAcl.get_Text(i, 2)
                        End If
                    End If
                Next
                .AuthDesigners = acls

                If .DefineType = CESEnum_ViewDefineType.CESEnum_ViewDefineType_Union Then
                    .UseIsNull = chkUseIsNull2.Checked
                    .IsDistinct = chkDistinct2.Checked
                Else
                    .UseIsNull = chkUseIsNull.Checked
                    .IsDistinct = ((chkDistinct.Enabled) AndAlso (chkDistinct.Checked))
                End If
                .NotAddRcIdRel = chkNotAddRcIdRel.Checked
            End With

            ' The new name goes to CopyNew instead of being set on m_RptView.Name.
            If Not m_rvRep.CopyNew(m_RptView, vn) Then Err.Raise(m_rvRep.ErrNumber, , m_rvRep.ErrDescription)

            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
Exit_Handle:
        Exit Sub
err:
        ErrorControl.EchoError(Err.Number, Err.Description, Me.Text, True, 0)
        Resume Exit_Handle
    End Sub

    ''' <summary>
    ''' The class picker updates m_ClassId and m_ClassFullName by reference. The text box is
    ''' refreshed only when the picker accepts.
    ''' </summary>
    Private Sub btnSelectClass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectClass.Click
        Dim setACL As Boolean = False

        Dim frmClass As New frmDgn_SelectViewClass

        If frmClass.ShowAndReturn(m_ClassId, m_ClassFullName, "", True, setACL) Then
            Me.txtClass.Text = m_ClassFullName
        End If

        ' setACL is only copied when True, so a later picker call cannot clear an earlier True.
        If setACL Then
            m_SetAcl = setACL
        End If
    End Sub

    Private Sub chkNotAddRcIdRel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkNotAddRcIdRel.CheckedChanged
        If chkNotAddRcIdRel.Checked Then
            ' The warning appears only for clicks after Load has finished.
            If ignoreJoinCond Then

                ErrorControl.EchoMsg(R("R59907"))
            End If

        End If
    End Sub

    ''' <summary>
    ''' Fetches metadata for the comma-separated table names and adds any table not yet cached under
    ''' its name. Errors are shown here and not passed on.
    ''' </summary>
    Private Sub SetTableDic(names As String)
        Try
            Dim fltr As New CESType_FilterTable
            fltr.dtNames = names
            Dim dts As ESDBTables
            dts = GetDBTables(fltr, True, False)
            If m_mDicTables Is Nothing Then m_mDicTables = New ESDBTables

            For Each tbl As ESDBTable In dts
                If Not m_mDicTables.ContainsKey(tbl.Name) Then m_mDicTables.Add(tbl.Name, tbl, tbl.Id)
            Next
        Catch ex As Exception
            ErrorControl.EchoError(-1, ex.Message, "", True, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the composite-mode grids from m_RptView. It writes one row per view field with its
    ''' name in the result-name column, one grdFilter row per table, and one table column inserted
    ''' before the result-name column.
    ''' </summary>
    Private Sub LoadUnionDefine()
        txtDs.Text = m_RptView.UnionDefine.TableNames
        SetTableDic(txtDs.Text)

        Dim i As Integer = 0

        grdFields.RowCount = m_RptView.Fields.Count

        For Each fld As ESDBField In m_RptView.Fields
            grdFields.set_Text(i, ColIdx_Type, fld.Name)
            ' The original field name is kept in the Tag so SaveUnionDefine can reuse the stored
            ' ESDBField even after the row is renamed.
            grdFields.Rows(i).Cells(ColIdx_Type).Tag = fld.Name
            i += 1
        Next

        Dim colIdx As Integer
        For Each tab As UnionDefineTab In m_RptView.UnionDefine.Tables
            grdFilter.RowCount += 1
            grdFilter.SetRow(grdFilter.RowCount - 1, New Object() {tab.Name, tab.Filter})

            Dim pop As New DataGridViewPopButtonColumn
            pop.Width = 160
            pop.MinimumWidth = Ocx11.GridConst.cstColWidthPopButton
            pop.Name = tab.Name
            ' Inserting at ColIdx_Type each time keeps the table columns in the same order as the
            ' grdFilter rows. grdFields_popup relies on this when it reads the filter row col-1
            ' for column col.
            grdFields.Columns.Insert(ColIdx_Type, pop)

            i = 0
            colIdx = grdFields.Columns.Item(tab.Name).Index
            For Each f As UnionDefineFld In tab.Flds
                ' The cell Tag holds the whole field definition, and the cell text shows only its
                ' alias.
                grdFields.Rows(i).Cells(colIdx).Tag = f
                grdFields.set_Text(i, colIdx, f.Alias)
                i += 1
            Next
        Next
    End Sub

    ''' <summary>
    ''' The result-name column is the second-to-last column. Table columns are inserted at this
    ''' index, so it moves right as tables are added.
    ''' </summary>
    Private Function ColIdx_Type() As Integer
        Return grdFields.Columns.Count - 2
    End Function

    ''' <summary>
    ''' Chooses the composite-mode tables and applies the difference to the grids. Removed tables
    ''' lose their filter row and column, and added tables get a new filter row and a column before
    ''' the result-name column, plus metadata in the cache.
    ''' </summary>
    Private Sub btnDs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDs.Click
        Try
            Dim frm As New frmDgn_SelectTable, idx As Integer, removedTables As String, addedTables As String

            Dim DBTables As String = txtDs.Text
            Dim joinCond As String = ""

            If frm.ShowAndReturn(DBTables, joinCond, "", "", False, 2) <> DialogResult.OK Then Exit Sub
            ' Cancel, an empty choice or an unchanged list leaves the grids as they are.
            If DBTables = "" Or DBTables = txtDs.Text Then Exit Sub
            removedTables = PubFunc.SetMinus(txtDs.Text, DBTables, ",")
            addedTables = PubFunc.SetMinus(DBTables, txtDs.Text, ",")

            If removedTables <> "" Then
                ' Both loops walk backwards so RemoveAt does not skip the next row or column.
                For idx = grdFilter.RowCount - 1 To 0 Step -1
                    If PubFunc.ItemExists(grdFilter.get_Text(idx, GrdFilterCol.Name), removedTables, ",") Then
                        grdFilter.Rows.RemoveAt(idx)
                    End If
                Next
                For idx = grdFields.ColumnCount - 1 To 0 Step -1
                    If PubFunc.ItemExists(grdFields.Columns.Item(idx).Name, removedTables, ",") Then
                        grdFields.Columns.RemoveAt(idx)
                    End If
                Next
                ' When the removed list equals the old list, every old table was dropped and the
                ' field rows are cleared too.
                If removedTables = txtDs.Text Then
                    grdFields.Rows.Clear()
                End If
            End If

            If addedTables <> "" Then
                Dim apdCols() As String = addedTables.Split(","c)
                Dim i As Integer = grdFilter.RowCount

                grdFilter.RowCount += apdCols.Length
                For idx = 0 To apdCols.Length - 1
                    ' New filter rows get only the table name, so their filter starts empty.
                    grdFilter.SetRow(i + idx, New Object() {apdCols(idx)})

                    Dim pop As New DataGridViewPopButtonColumn
                    pop.Width = 160
                    pop.MinimumWidth = Ocx11.GridConst.cstColWidthPopButton
                    pop.Name = apdCols(idx)
                    grdFields.Columns.Insert(ColIdx_Type, pop)

                Next
                SetTableDic(addedTables)
            End If


            txtDs.Text = DBTables
            frm = Nothing
        Catch ex As Exception
            ErrorControl.EchoError(-1, ex.Message, Me.Text, True, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the filter of the current row. The row and col arguments are not used.
    ''' </summary>
    Private Sub grdFilter_popClear(row As Integer, col As Integer) Handles grdFilter.popClear
        If grdFilter.RowCount = 0 Then Exit Sub
        Dim currow As Integer
        currow = grdFilter.CurrentRowIndex
        If currow < 0 Then Exit Sub
        grdFilter.set_Text(currow, GrdFilterCol.Exp, "")
    End Sub

    ''' <summary>
    ''' Edits the current row's filter with the boolean expression editor, scoped to that row's
    ''' table. The result is stored trimmed, and the cell is unchanged if the editor is cancelled.
    ''' </summary>
    Private Sub grdFilter_popup(ByVal eventSender As System.Object, ByVal eventArgs As Ocx11.BtnPopupEventArgs) Handles grdFilter.popup
        Try
            If grdFilter.RowCount = 0 Then Exit Sub
            Dim currow As Integer
            currow = grdFilter.CurrentRowIndex
            If currow < 0 Then Exit Sub
            Dim exp As String, fromDs As String
            exp = grdFilter.get_Text(currow, GrdFilterCol.Exp)
            fromDs = grdFilter.get_Text(currow, GrdFilterCol.Name)
            Dim frm As New frmDgn_Exp
            If frm.ShowAndReturn(exp, False, Enum_ExpDataType.Enum_ExpDataType_Boolean, Enum_esExpUseFor.Enum_esExpUseFor_FilterCond, Enum_ExpDataType.Enum_ExpDataType_Boolean, fromDs, "", R("R39941", "筛选条件"), False, 0, "", "", "", "", False) <> DialogResult.OK Then Exit Sub
            grdFilter.set_Text(currow, GrdFilterCol.Exp, Trim(exp))
        Catch ex As Exception
            ErrorControl.EchoError(-1, ex.Message, Me.Text, True, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the expression from a cell's UnionDefineFld, or an empty string when the cell has no
    ''' Tag.
    ''' </summary>
    Private Function GetGridFldExp(ByVal row As Integer, ByVal col As Integer) As String
        Dim f As UnionDefineFld = CType(grdFields.Rows(row).Cells(col).Tag, UnionDefineFld)
        If f Is Nothing Then
            Return ""
        End If
        Return f.Exp
    End Function

    ''' <summary>
    ''' Reads the Tag without a Nothing check, so the cell must already hold a UnionDefineFld.
    ''' </summary>
    Private Function GetGridFldType(ByVal row As Integer, ByVal col As Integer) As Integer
        Dim f As UnionDefineFld = CType(grdFields.Rows(row).Cells(col).Tag, UnionDefineFld)
        Return CInt(f.BaseType)
    End Function

    ''' <summary>
    ''' Creates the cell's UnionDefineFld when the Tag is empty, otherwise updates it in place. It
    ''' then stores the field back in the Tag.
    ''' </summary>
    Private Sub SetTag(ByVal row As Integer, ByVal col As Integer, ByVal aliasName As String, ByVal exp As String, ByVal baseType As Integer)
        Dim f As UnionDefineFld = CType(grdFields.Rows(row).Cells(col).Tag, UnionDefineFld)
        If f Is Nothing Then
            f = New UnionDefineFld
        End If
        f.Alias = aliasName
        f.Exp = exp
        f.BaseType = CType(baseType, CESEnum_BaseType)
        grdFields.Rows(row).Cells(col).Tag = f
    End Sub

    ''' <summary>
    ''' Does nothing for a cell without a Tag, so no definition is created just to hold an
    ''' expression.
    ''' </summary>
    Private Sub SetGridFldExp(ByVal row As Integer, ByVal col As Integer, ByVal exp As String)
        Dim f As UnionDefineFld = CType(grdFields.Rows(row).Cells(col).Tag, UnionDefineFld)
        If f Is Nothing Then
            Return
        End If
        f.Exp = exp
    End Sub

    ''' <summary>
    ''' Checks pasted text as a field expression for the column's table and applies it to every
    ''' checked row. The row it was pasted into is checked first so it is always included. An
    ''' invalid expression clears the cell and shows the wrapper's error.
    ''' </summary>
    Private Sub grdFields_AfterPopPaste(row As Integer, col As Integer) Handles grdFields.AfterPopPaste
        Dim Arr() As String
        Dim mulit As Boolean
        Dim i As Integer
        Dim eName As String
        Dim dtLabel As String

        Dim v As String = grdFields.get_Text(row, col)
        v = Trim(Replace(v, vbCrLf, " "))

        Arr = v.Split("."c)

        dtLabel = grdFields.Columns.Item(col).HeaderText

        eName = ""
        Dim t As ESDBTable = Nothing

        ' A bare name is qualified with the column header's table when that table has the field.
        ' For example, header Orders and pasted "Qty" give "Orders.Qty".
        If Arr.Length = 1 AndAlso m_mDicTables.ContainsKey(dtLabel) Then
            t = m_mDicTables.Item(dtLabel)
            If Not t Is Nothing AndAlso t.Fields.ContainsKey(v) Then
                v = dtLabel + "." + v
            End If
        End If

        ' Verification is scoped to this column's table. Verify returns the multi-field flag in
        ' mulit and the base type in i.
        expWrapper.setDts(dtLabel)

        Dim estr As String
        estr = ""

        Dim fmName As String
        fmName = ""
        If Not expWrapper.Verify(Enum_esExpUseFor.Enum_esExpUseFor_RepoFields, v, estr, mulit, i) Then
            grdFields.set_Text(row, col, "")
            SetGridFldExp(row, col, "")
            ErrorControl.EchoError(-1, expWrapper.ErrDescription, Me.Text, True, 0)
            Exit Sub
        End If

        If grdFields.get_Checked(row) = False Then
            grdFields.set_Checked(row, True)
        End If

        For j As Integer = 0 To grdFields.RowCount - 1
            If Not grdFields.get_Checked(j) Then
                Continue For
            End If

            ' For a multi-field expression the alias is the part after the first dot, and matching
            ' cells in other tables are filled. Otherwise the whole expression serves as both
            ' alias and expression.
            If mulit Then
                eName = v.Split("."c)(1)
                AddStdOutputExpField(eName, j, col)
                SetTag(j, col, eName, v, i)
                grdFields.set_Text(j, col, eName)
            Else
                SetTag(j, col, v, v, i)
                grdFields.set_Text(j, col, v)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Clears the clicked cell's text and Tag, so SaveUnionDefine sees no field for this table in
    ''' this row.
    ''' </summary>
    Private Sub grdFields_popClear(row As Integer, col As Integer) Handles grdFields.popClear
        If grdFields.RowCount = 0 Then Exit Sub
        Dim currow As Integer, realCol As Integer
        currow = grdFields.CurrentRowIndex

        If currow < 0 Then Exit Sub
        '取消
        realCol = grdFields.RealColumnIndex(col)
        grdFields.set_Text(currow, realCol, "")
        grdFields.Rows(currow).Cells(realCol).Tag = Nothing
    End Sub

    Private Sub grdFields_popup(ByVal eventSender As System.Object, ByVal eventArgs As Ocx11.BtnPopupEventArgs) Handles grdFields.popup
        Try
            If grdFields.RowCount = 0 Then Exit Sub
            Dim currow As Integer

            currow = grdFields.CurrentRowIndex
            If currow < 0 Then Exit Sub
            Dim exp As String, col As Integer
            Dim fromDs As String
            Dim mulit As Boolean
            ' The displayed index is mapped to the real column index, which then gives filter row
            ' col-1 and the table that scopes the editor.
            col = grdFields.RealColumnIndex(eventArgs.ColumnIndex)

            fromDs = grdFilter.get_Text(col - 1, GrdFilterCol.Name)
            exp = GetGridFldExp(currow, col)
            Dim BaseType As Enum_ExpDataType = Enum_ExpDataType.Enum_ExpDataType_Vary
            Dim frm As New frmDgn_Exp
            If frm.ShowAndReturn(exp, mulit, BaseType, Enum_esExpUseFor.Enum_esExpUseFor_RepoFields, Enum_ExpDataType.Enum_ExpDataType_Vary, fromDs, "", "", False, 0, "", "", "", "", False) = DialogResult.OK Then
                If mulit Then
                    Dim Arr() As String
                    Arr = Split(exp, ".")
                    ' A multi-field result needs a dot. Its alias is the text after the dot, for
                    ' example "Orders.Qty" gives "Qty", and an expression without a dot is
                    ' ignored.
                    If UBound(Arr) > 0 Then
                        AddStdOutputExpField(Arr(1), currow, col)
                        SetTag(currow, col, Arr(1), exp, BaseType)
                        grdFields.set_Text(currow, col, Arr(1))
                    End If
                Else
                    SetTag(currow, col, exp, exp, BaseType)
                    grdFields.set_Text(currow, col, exp)
                End If
            End If
            frm = Nothing

        Catch ex As Exception
            ErrorControl.EchoError(-1, ex.Message, Me.Text, True, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the empty cells of a row after one table's field is chosen. rCnt, the table count plus
    ''' one, is the result-name column index, which gets expName if empty. Each other table column
    ''' gets a same-named field of that table, with expression "Table.Name" and that field's type.
    ''' For example, choosing A.Qty fills B with B.Qty when B has Qty.
    ''' </summary>
    Private Sub AddStdOutputExpField(ByVal expName As String, ByVal row As Integer, ByVal col As Integer)
        Dim rCnt As Integer = grdFilter.RowCount + 1

        For idx As Integer = 1 To rCnt
            If idx <> col Then
                If Not String.IsNullOrEmpty(grdFields.get_Text(row, idx)) Then
                    Continue For
                End If

                ' The index equal to rCnt is the result-name column, which holds only the name and
                ' no Tag.
                If idx = rCnt Then
                    grdFields.set_Text(row, idx, expName)
                Else
                    Dim dtName As String, tbl As ESDBTable
                    dtName = grdFilter.get_Text(idx - 1, GrdFilterCol.Name)

                    tbl = m_mDicTables.Item(dtName)

                    If Not tbl Is Nothing AndAlso tbl.Fields.ContainsKey(expName) Then
                        grdFields.set_Text(row, idx, expName)
                        SetTag(row, idx, expName, dtName & "." & expName, tbl.Fields.Item(expName).BaseType)
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Enables the move buttons from the current row's position: nothing for zero or one row, only
    ''' down on the first row, and only up on the last.
    ''' </summary>
    Private Sub HavePopRow()
        If grdFields.RowCount <= 1 Then
            cmdUp.Enabled = False
            cmdDown.Enabled = False

            Return
        End If

        If grdFields.CurrentRowIndex = 0 Then
            cmdUp.Enabled = False
            cmdDown.Enabled = True
        ElseIf grdFields.CurrentRowIndex = grdFields.RowCount - 1 Then
            cmdUp.Enabled = True
            cmdDown.Enabled = False
        Else
            cmdUp.Enabled = True
            cmdDown.Enabled = True
        End If
    End Sub

    Private Sub CheckDelRow()
        If grdFields.RowCount = 0 Then
            cmdDel.Enabled = False
            Return
        End If
        cmdDel.Enabled = True
    End Sub


    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
        grdFields.Rows.Add()
        HavePopRow()
        CheckDelRow()
    End Sub

    ''' <summary>
    ''' Deletes every checked row. The loop runs backwards so the indexes stay valid.
    ''' </summary>
    Private Sub cmdDel_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDel.Click
        If grdFields.RowCount = 0 Then Exit Sub
        Dim e As Integer
        For e = grdFields.RowCount - 1 To 0 Step -1
            If grdFields.get_Checked(e) Then
                grdFields.Rows.RemoveAt(e)
            End If
        Next
        HavePopRow()
        CheckDelRow()
    End Sub

    Private Sub cmdUp_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUp.Click
        grdFields.UpRow(-1)
        HavePopRow()
    End Sub

    Private Sub cmdDown_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDown.Click
        grdFields.DownRow(-1)
        HavePopRow()
    End Sub

    ''' <summary>
    ''' Adds one grdFields row per expression returned by the batch field picker. The picker is
    ''' given a map from each table column to the comma list of texts already in that column.
    ''' </summary>
    Private Sub btnBatchAdd_Click(sender As Object, e As EventArgs) Handles btnBatchAdd.Click
        Try
            If String.IsNullOrEmpty(txtDs.Text) Then Exit Sub

            Dim t As String()
            Dim tExp As String()

            Dim dts As New Dictionary(Of String, String)

            If grdFields.RowCount > 0 Then
                For i As Integer = 0 To grdFields.RowCount - 1

                    ' Only the table columns are collected, which runs up to but not including the
                    ' result-name column.
                    For col As Integer = 1 To ColIdx_Type - 1
                        Dim dtTitle As String = grdFields.Columns.Item(col).Name

                        If Not dts.ContainsKey(dtTitle) Then dts.Add(dtTitle, "")

                        dts.Item(dtTitle) = PubFunc.AppItemToList(grdFields.get_Text(i, col), dts.Item(dtTitle), ",", False)
                    Next
                Next
            End If

            Dim fldname As String
            fldname = ""
            Dim exps As String
            exps = ""
            Dim tgtCol As Integer

            Dim batchAdd As New frmDgn_SelectViewFldUnion

            If batchAdd.ShowAndReturn(txtDs.Text, Enum_ExpDataType.Enum_ExpDataType_Vary, exps, fldname, dts) <> DialogResult.OK Then Exit Sub

            If String.IsNullOrEmpty(exps) Then Exit Sub

            tgtCol = grdFields.Columns.Item(fldname).Index

            ' The picker returns items like "Table.Field@type" separated by commas, and fldname
            ' names the target table column. Each item becomes a row with alias Field, expression
            ' Table.Field and that type, and the other tables are filled by name.
            t = exps.Split(","c)

            For i As Integer = 0 To t.Length - 1
                tExp = t(i).Split("@"c)


                grdFields.RowCount += 1
                grdFields.set_Text(grdFields.RowCount - 1, tgtCol, tExp(0).Split("."c)(1))
                SetTag(grdFields.RowCount - 1, tgtCol, tExp(0).Split("."c)(1), tExp(0), tExp(1))
                AddStdOutputExpField(tExp(0).Split("."c)(1), grdFields.RowCount - 1, tgtCol)
            Next
        Catch ex As Exception
            ErrorControl.EchoError(-1, ex.Message, Me.Text, True, 0)
        End Try

    End Sub

End Class
