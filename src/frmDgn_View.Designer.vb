<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDgn_View
    Inherits ObtaTor.BaseDialogForm

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Private WithEvents txtName As MetroFramework.Controls.MetroTextBox
    Private WithEvents cboDirectSql As Ocx11.MyNoEditCbo
    Private WithEvents cmdCancel As MetroFramework.Controls.MetroButton
    Private WithEvents cmdOK As MetroFramework.Controls.MetroButton
    Private WithEvents Label3 As MetroFramework.Controls.MetroLabel
    Private WithEvents cmdSelTable As MetroFramework.Controls.MetroButton
    Private WithEvents cmdFilter As MetroFramework.Controls.MetroButton
    Private WithEvents cmdFlds As MetroFramework.Controls.MetroButton
    Private WithEvents txtDesc As System.Windows.Forms.RichTextBox
    Private WithEvents chkUseIsNull As MetroFramework.Controls.MetroCheckBox
    Private WithEvents P0 As System.Windows.Forms.TabPage
    Private WithEvents Label4 As MetroFramework.Controls.MetroLabel
    Private WithEvents txtSql As MetroFramework.Controls.MetroTextBox
    Private WithEvents P1 As System.Windows.Forms.TabPage
    Private WithEvents Label5 As MetroFramework.Controls.MetroLabel
    Private WithEvents grdAcl As Ocx11.MyGrid
    Private WithEvents P2 As System.Windows.Forms.TabPage
    Private WithEvents Stab As System.Windows.Forms.TabControl
    Private WithEvents Label2 As MetroFramework.Controls.MetroLabel
    Private WithEvents Label1 As MetroFramework.Controls.MetroLabel
    Friend WithEvents cmdSaveAs As MetroFramework.Controls.MetroButton
    Friend WithEvents lblClass As MetroFramework.Controls.MetroLabel
    Friend WithEvents txtClass As MetroFramework.Controls.MetroTextBox
    Friend WithEvents btnSelectClass As MetroFramework.Controls.MetroButton
    Friend WithEvents P3 As System.Windows.Forms.TabPage
    Friend WithEvents txtRemark As System.Windows.Forms.RichTextBox
    Friend WithEvents chkDistinct As MetroFramework.Controls.MetroCheckBox
    Friend WithEvents chkNotAddRcIdRel As MetroFramework.Controls.MetroCheckBox
    Friend WithEvents P00 As System.Windows.Forms.TabPage
    Private WithEvents MetroLabel1 As MetroFramework.Controls.MetroLabel
    Private WithEvents MetroLabel2 As MetroFramework.Controls.MetroLabel
    Private WithEvents MetroLabel3 As MetroFramework.Controls.MetroLabel
    Private WithEvents grdFields As Ocx11.MyGrid
    Private WithEvents grdFilter As Ocx11.MyGrid
    Friend WithEvents btnDs As MetroFramework.Controls.MetroButton
    Friend WithEvents txtDs As MetroFramework.Controls.MetroTextBox
    Private WithEvents cmdAdd As MetroFramework.Controls.MetroButton
    Private WithEvents cmdDel As MetroFramework.Controls.MetroButton
    Private WithEvents cmdUp As MetroFramework.Controls.MetroButton
    Private WithEvents cmdDown As MetroFramework.Controls.MetroButton
    Friend WithEvents btnBatchAdd As MetroFramework.Controls.MetroButton
    Friend WithEvents chkDistinct2 As MetroFramework.Controls.MetroCheckBox
    Private WithEvents chkUseIsNull2 As MetroFramework.Controls.MetroCheckBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.txtName = New MetroFramework.Controls.MetroTextBox()
        Me.cmdCancel = New MetroFramework.Controls.MetroButton()
        Me.cmdOK = New MetroFramework.Controls.MetroButton()
        Me.Stab = New System.Windows.Forms.TabControl()
        Me.P0 = New System.Windows.Forms.TabPage()
        Me.chkNotAddRcIdRel = New MetroFramework.Controls.MetroCheckBox()
        Me.chkDistinct = New MetroFramework.Controls.MetroCheckBox()
        Me.Label3 = New MetroFramework.Controls.MetroLabel()
        Me.cmdSelTable = New MetroFramework.Controls.MetroButton()
        Me.cmdFilter = New MetroFramework.Controls.MetroButton()
        Me.cmdFlds = New MetroFramework.Controls.MetroButton()
        Me.txtDesc = New System.Windows.Forms.RichTextBox()
        Me.chkUseIsNull = New MetroFramework.Controls.MetroCheckBox()
        Me.P00 = New System.Windows.Forms.TabPage()
        Me.chkDistinct2 = New MetroFramework.Controls.MetroCheckBox()
        Me.chkUseIsNull2 = New MetroFramework.Controls.MetroCheckBox()
        Me.btnBatchAdd = New MetroFramework.Controls.MetroButton()
        Me.cmdAdd = New MetroFramework.Controls.MetroButton()
        Me.cmdDel = New MetroFramework.Controls.MetroButton()
        Me.cmdUp = New MetroFramework.Controls.MetroButton()
        Me.cmdDown = New MetroFramework.Controls.MetroButton()
        Me.btnDs = New MetroFramework.Controls.MetroButton()
        Me.MetroLabel3 = New MetroFramework.Controls.MetroLabel()
        Me.txtDs = New MetroFramework.Controls.MetroTextBox()
        Me.MetroLabel2 = New MetroFramework.Controls.MetroLabel()
        Me.MetroLabel1 = New MetroFramework.Controls.MetroLabel()
        Me.P1 = New System.Windows.Forms.TabPage()
        Me.Label4 = New MetroFramework.Controls.MetroLabel()
        Me.txtSql = New MetroFramework.Controls.MetroTextBox()
        Me.P2 = New System.Windows.Forms.TabPage()
        Me.Label5 = New MetroFramework.Controls.MetroLabel()
        Me.P3 = New System.Windows.Forms.TabPage()
        Me.txtRemark = New System.Windows.Forms.RichTextBox()
        Me.Label2 = New MetroFramework.Controls.MetroLabel()
        Me.Label1 = New MetroFramework.Controls.MetroLabel()
        Me.cmdSaveAs = New MetroFramework.Controls.MetroButton()
        Me.lblClass = New MetroFramework.Controls.MetroLabel()
        Me.txtClass = New MetroFramework.Controls.MetroTextBox()
        Me.btnSelectClass = New MetroFramework.Controls.MetroButton()
        Me.cboDirectSql = New Ocx11.MyNoEditCbo()
        Me.grdFields = New Ocx11.MyGrid()
        Me.grdFilter = New Ocx11.MyGrid()
        Me.grdAcl = New Ocx11.MyGrid()
        Me.Stab.SuspendLayout()
        Me.P0.SuspendLayout()
        Me.P00.SuspendLayout()
        Me.P1.SuspendLayout()
        Me.P2.SuspendLayout()
        Me.P3.SuspendLayout()
        CType(Me.grdFields, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdAcl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtName
        '
        Me.txtName.CustomButton.Image = Nothing
        Me.txtName.CustomButton.Location = New System.Drawing.Point(309, 1)
        Me.txtName.CustomButton.Name = ""
        Me.txtName.CustomButton.Size = New System.Drawing.Size(23, 23)
        Me.txtName.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.txtName.CustomButton.TabIndex = 1
        Me.txtName.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.txtName.CustomButton.UseSelectable = True
        Me.txtName.CustomButton.Visible = False
        Me.txtName.Lines = New String(-1) {}
        Me.txtName.Location = New System.Drawing.Point(102, 44)
        Me.txtName.MaxLength = 32767
        Me.txtName.Name = "txtName"
        Me.txtName.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.txtName.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.txtName.SelectedText = ""
        Me.txtName.SelectionLength = 0
        Me.txtName.SelectionStart = 0
        Me.txtName.ShortcutsEnabled = True
        Me.txtName.Size = New System.Drawing.Size(333, 25)
        Me.txtName.TabIndex = 0
        Me.txtName.UseSelectable = True
        Me.txtName.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.txtName.WaterMarkFont = New System.Drawing.Font("微软雅黑", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        Me.txtName.WordWrap = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(702, 653)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(85, 25)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Tag = "2"
        Me.cmdCancel.Text = "取消"
        Me.cmdCancel.UseSelectable = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Highlight = True
        Me.cmdOK.Location = New System.Drawing.Point(607, 653)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(85, 25)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Tag = "1"
        Me.cmdOK.Text = "确定"
        Me.cmdOK.UseSelectable = True
        '
        'Stab
        '
        Me.Stab.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Stab.Controls.Add(Me.P0)
        Me.Stab.Controls.Add(Me.P00)
        Me.Stab.Controls.Add(Me.P1)
        Me.Stab.Controls.Add(Me.P2)
        Me.Stab.Controls.Add(Me.P3)
        Me.Stab.Font = New System.Drawing.Font("微软雅黑", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(134, Byte))
        Me.Stab.ItemSize = New System.Drawing.Size(42, 18)
        Me.Stab.Location = New System.Drawing.Point(14, 141)
        Me.Stab.Name = "Stab"
        Me.Stab.SelectedIndex = 0
        Me.Stab.Size = New System.Drawing.Size(777, 506)
        Me.Stab.TabIndex = 2
        '
        'P0
        '
        Me.P0.BackColor = System.Drawing.SystemColors.Window
        Me.P0.Controls.Add(Me.chkNotAddRcIdRel)
        Me.P0.Controls.Add(Me.chkDistinct)
        Me.P0.Controls.Add(Me.Label3)
        Me.P0.Controls.Add(Me.cmdSelTable)
        Me.P0.Controls.Add(Me.cmdFilter)
        Me.P0.Controls.Add(Me.cmdFlds)
        Me.P0.Controls.Add(Me.txtDesc)
        Me.P0.Controls.Add(Me.chkUseIsNull)
        Me.P0.Location = New System.Drawing.Point(4, 22)
        Me.P0.Name = "P0"
        Me.P0.Size = New System.Drawing.Size(769, 480)
        Me.P0.TabIndex = 0
        Me.P0.Tag = "R37000"
        Me.P0.Text = "视图定义"
        '
        'chkNotAddRcIdRel
        '
        Me.chkNotAddRcIdRel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkNotAddRcIdRel.AutoSize = True
        Me.chkNotAddRcIdRel.Location = New System.Drawing.Point(8, 447)
        Me.chkNotAddRcIdRel.Name = "chkNotAddRcIdRel"
        Me.chkNotAddRcIdRel.Size = New System.Drawing.Size(204, 17)
        Me.chkNotAddRcIdRel.TabIndex = 19
        Me.chkNotAddRcIdRel.Tag = "R59906"
        Me.chkNotAddRcIdRel.Text = "同模板数据表不添加默认关联条件"
        Me.chkNotAddRcIdRel.UseSelectable = True
        '
        'chkDistinct
        '
        Me.chkDistinct.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkDistinct.AutoSize = True
        Me.chkDistinct.Location = New System.Drawing.Point(8, 423)
        Me.chkDistinct.Name = "chkDistinct"
        Me.chkDistinct.Size = New System.Drawing.Size(84, 17)
        Me.chkDistinct.TabIndex = 18
        Me.chkDistinct.Tag = "R53972"
        Me.chkDistinct.Text = "过滤重复项"
        Me.chkDistinct.UseSelectable = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(5, 14)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(287, 20)
        Me.Label3.TabIndex = 14
        Me.Label3.Tag = "37006"
        Me.Label3.Text = "37006请依次点击右侧的按钮，输入视图定义"
        '
        'cmdSelTable
        '
        Me.cmdSelTable.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSelTable.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSelTable.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSelTable.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSelTable.Location = New System.Drawing.Point(651, 36)
        Me.cmdSelTable.Name = "cmdSelTable"
        Me.cmdSelTable.Size = New System.Drawing.Size(105, 25)
        Me.cmdSelTable.TabIndex = 7
        Me.cmdSelTable.Tag = "37007"
        Me.cmdSelTable.Text = "370071：选择数据源"
        Me.cmdSelTable.UseSelectable = True
        '
        'cmdFilter
        '
        Me.cmdFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdFilter.BackColor = System.Drawing.SystemColors.Control
        Me.cmdFilter.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdFilter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdFilter.Location = New System.Drawing.Point(651, 67)
        Me.cmdFilter.Name = "cmdFilter"
        Me.cmdFilter.Size = New System.Drawing.Size(105, 25)
        Me.cmdFilter.TabIndex = 8
        Me.cmdFilter.Tag = "37008"
        Me.cmdFilter.Text = "370082：筛选条件"
        Me.cmdFilter.UseSelectable = True
        '
        'cmdFlds
        '
        Me.cmdFlds.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdFlds.BackColor = System.Drawing.SystemColors.Control
        Me.cmdFlds.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdFlds.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdFlds.Location = New System.Drawing.Point(651, 98)
        Me.cmdFlds.Name = "cmdFlds"
        Me.cmdFlds.Size = New System.Drawing.Size(105, 25)
        Me.cmdFlds.TabIndex = 9
        Me.cmdFlds.Tag = "37009"
        Me.cmdFlds.Text = "370093：结果数据"
        Me.cmdFlds.UseSelectable = True
        '
        'txtDesc
        '
        Me.txtDesc.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDesc.BackColor = System.Drawing.SystemColors.Window
        Me.txtDesc.Location = New System.Drawing.Point(8, 36)
        Me.txtDesc.Name = "txtDesc"
        Me.txtDesc.ReadOnly = True
        Me.txtDesc.Size = New System.Drawing.Size(637, 359)
        Me.txtDesc.TabIndex = 6
        Me.txtDesc.Text = ""
        '
        'chkUseIsNull
        '
        Me.chkUseIsNull.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkUseIsNull.AutoSize = True
        Me.chkUseIsNull.BackColor = System.Drawing.Color.Transparent
        Me.chkUseIsNull.Checked = True
        Me.chkUseIsNull.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUseIsNull.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkUseIsNull.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkUseIsNull.Location = New System.Drawing.Point(8, 401)
        Me.chkUseIsNull.Name = "chkUseIsNull"
        Me.chkUseIsNull.Size = New System.Drawing.Size(192, 17)
        Me.chkUseIsNull.TabIndex = 17
        Me.chkUseIsNull.Tag = "39989"
        Me.chkUseIsNull.Text = "自动用默认值替换数据中的空值"
        Me.chkUseIsNull.UseSelectable = True
        '
        'P00
        '
        Me.P00.Controls.Add(Me.chkDistinct2)
        Me.P00.Controls.Add(Me.chkUseIsNull2)
        Me.P00.Controls.Add(Me.btnBatchAdd)
        Me.P00.Controls.Add(Me.cmdAdd)
        Me.P00.Controls.Add(Me.cmdDel)
        Me.P00.Controls.Add(Me.cmdUp)
        Me.P00.Controls.Add(Me.cmdDown)
        Me.P00.Controls.Add(Me.grdFields)
        Me.P00.Controls.Add(Me.grdFilter)
        Me.P00.Controls.Add(Me.btnDs)
        Me.P00.Controls.Add(Me.MetroLabel3)
        Me.P00.Controls.Add(Me.txtDs)
        Me.P00.Controls.Add(Me.MetroLabel2)
        Me.P00.Controls.Add(Me.MetroLabel1)
        Me.P00.Location = New System.Drawing.Point(4, 22)
        Me.P00.Name = "P00"
        Me.P00.Padding = New System.Windows.Forms.Padding(3)
        Me.P00.Size = New System.Drawing.Size(769, 480)
        Me.P00.TabIndex = 4
        Me.P00.Tag = "R37000"
        Me.P00.Text = "视图定义"
        Me.P00.UseVisualStyleBackColor = True
        '
        'chkDistinct2
        '
        Me.chkDistinct2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkDistinct2.AutoSize = True
        Me.chkDistinct2.Location = New System.Drawing.Point(84, 452)
        Me.chkDistinct2.Name = "chkDistinct2"
        Me.chkDistinct2.Size = New System.Drawing.Size(84, 17)
        Me.chkDistinct2.TabIndex = 26
        Me.chkDistinct2.Tag = "R53972"
        Me.chkDistinct2.Text = "过滤重复项"
        Me.chkDistinct2.UseSelectable = True
        '
        'chkUseIsNull2
        '
        Me.chkUseIsNull2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkUseIsNull2.AutoSize = True
        Me.chkUseIsNull2.BackColor = System.Drawing.Color.Transparent
        Me.chkUseIsNull2.Checked = True
        Me.chkUseIsNull2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUseIsNull2.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkUseIsNull2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkUseIsNull2.Location = New System.Drawing.Point(84, 430)
        Me.chkUseIsNull2.Name = "chkUseIsNull2"
        Me.chkUseIsNull2.Size = New System.Drawing.Size(192, 17)
        Me.chkUseIsNull2.TabIndex = 25
        Me.chkUseIsNull2.Tag = "39989"
        Me.chkUseIsNull2.Text = "自动用默认值替换数据中的空值"
        Me.chkUseIsNull2.UseSelectable = True
        '
        'btnBatchAdd
        '
        Me.btnBatchAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBatchAdd.Location = New System.Drawing.Point(684, 284)
        Me.btnBatchAdd.Name = "btnBatchAdd"
        Me.btnBatchAdd.Size = New System.Drawing.Size(75, 25)
        Me.btnBatchAdd.TabIndex = 24
        Me.btnBatchAdd.Tag = "R53963"
        Me.btnBatchAdd.Text = "批量添加"
        Me.btnBatchAdd.UseSelectable = True
        '
        'cmdAdd
        '
        Me.cmdAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAdd.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAdd.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAdd.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAdd.Location = New System.Drawing.Point(684, 159)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(75, 25)
        Me.cmdAdd.TabIndex = 20
        Me.cmdAdd.Tag = "24703"
        Me.cmdAdd.Text = "增加"
        Me.cmdAdd.UseSelectable = True
        '
        'cmdDel
        '
        Me.cmdDel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDel.Location = New System.Drawing.Point(684, 191)
        Me.cmdDel.Name = "cmdDel"
        Me.cmdDel.Size = New System.Drawing.Size(75, 25)
        Me.cmdDel.TabIndex = 21
        Me.cmdDel.Tag = "24704"
        Me.cmdDel.Text = "删除"
        Me.cmdDel.UseSelectable = True
        '
        'cmdUp
        '
        Me.cmdUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdUp.BackColor = System.Drawing.SystemColors.Control
        Me.cmdUp.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdUp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdUp.Location = New System.Drawing.Point(684, 222)
        Me.cmdUp.Name = "cmdUp"
        Me.cmdUp.Size = New System.Drawing.Size(75, 25)
        Me.cmdUp.TabIndex = 22
        Me.cmdUp.Tag = "24705"
        Me.cmdUp.Text = "上移"
        Me.cmdUp.UseSelectable = True
        '
        'cmdDown
        '
        Me.cmdDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDown.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDown.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDown.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDown.Location = New System.Drawing.Point(684, 253)
        Me.cmdDown.Name = "cmdDown"
        Me.cmdDown.Size = New System.Drawing.Size(75, 25)
        Me.cmdDown.TabIndex = 23
        Me.cmdDown.Tag = "24706"
        Me.cmdDown.Text = "下移"
        Me.cmdDown.UseSelectable = True
        '
        'btnDs
        '
        Me.btnDs.Location = New System.Drawing.Point(423, 14)
        Me.btnDs.Name = "btnDs"
        Me.btnDs.Size = New System.Drawing.Size(33, 25)
        Me.btnDs.TabIndex = 17
        Me.btnDs.Text = "..."
        Me.btnDs.UseSelectable = True
        '
        'MetroLabel3
        '
        Me.MetroLabel3.AutoSize = True
        Me.MetroLabel3.BackColor = System.Drawing.Color.Transparent
        Me.MetroLabel3.Cursor = System.Windows.Forms.Cursors.Default
        Me.MetroLabel3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MetroLabel3.Location = New System.Drawing.Point(9, 156)
        Me.MetroLabel3.Name = "MetroLabel3"
        Me.MetroLabel3.Size = New System.Drawing.Size(79, 20)
        Me.MetroLabel3.TabIndex = 15
        Me.MetroLabel3.Tag = "37016"
        Me.MetroLabel3.Text = "结果数据："
        '
        'txtDs
        '
        Me.txtDs.CustomButton.Image = Nothing
        Me.txtDs.CustomButton.Location = New System.Drawing.Point(309, 1)
        Me.txtDs.CustomButton.Name = ""
        Me.txtDs.CustomButton.Size = New System.Drawing.Size(23, 23)
        Me.txtDs.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.txtDs.CustomButton.TabIndex = 1
        Me.txtDs.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.txtDs.CustomButton.UseSelectable = True
        Me.txtDs.CustomButton.Visible = False
        Me.txtDs.Lines = New String(-1) {}
        Me.txtDs.Location = New System.Drawing.Point(84, 14)
        Me.txtDs.MaxLength = 32767
        Me.txtDs.Name = "txtDs"
        Me.txtDs.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.txtDs.ReadOnly = True
        Me.txtDs.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.txtDs.SelectedText = ""
        Me.txtDs.SelectionLength = 0
        Me.txtDs.SelectionStart = 0
        Me.txtDs.ShortcutsEnabled = True
        Me.txtDs.Size = New System.Drawing.Size(333, 25)
        Me.txtDs.TabIndex = 16
        Me.txtDs.UseSelectable = True
        Me.txtDs.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.txtDs.WaterMarkFont = New System.Drawing.Font("微软雅黑", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        Me.txtDs.WordWrap = True
        '
        'MetroLabel2
        '
        Me.MetroLabel2.AutoSize = True
        Me.MetroLabel2.BackColor = System.Drawing.Color.Transparent
        Me.MetroLabel2.Cursor = System.Windows.Forms.Cursors.Default
        Me.MetroLabel2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MetroLabel2.Location = New System.Drawing.Point(9, 45)
        Me.MetroLabel2.Name = "MetroLabel2"
        Me.MetroLabel2.Size = New System.Drawing.Size(79, 20)
        Me.MetroLabel2.TabIndex = 15
        Me.MetroLabel2.Tag = "37015"
        Me.MetroLabel2.Text = "筛选条件："
        '
        'MetroLabel1
        '
        Me.MetroLabel1.AutoSize = True
        Me.MetroLabel1.BackColor = System.Drawing.Color.Transparent
        Me.MetroLabel1.Cursor = System.Windows.Forms.Cursors.Default
        Me.MetroLabel1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MetroLabel1.Location = New System.Drawing.Point(9, 15)
        Me.MetroLabel1.Name = "MetroLabel1"
        Me.MetroLabel1.Size = New System.Drawing.Size(65, 20)
        Me.MetroLabel1.TabIndex = 15
        Me.MetroLabel1.Tag = "37013"
        Me.MetroLabel1.Text = "数据源："
        '
        'P1
        '
        Me.P1.BackColor = System.Drawing.SystemColors.Window
        Me.P1.Controls.Add(Me.Label4)
        Me.P1.Controls.Add(Me.txtSql)
        Me.P1.Location = New System.Drawing.Point(4, 22)
        Me.P1.Name = "P1"
        Me.P1.Size = New System.Drawing.Size(769, 480)
        Me.P1.TabIndex = 1
        Me.P1.Tag = "R37004"
        Me.P1.Text = "SQL 语句"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(8, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(299, 20)
        Me.Label4.TabIndex = 15
        Me.Label4.Tag = "37010"
        Me.Label4.Text = "37010请在下面直接输入定义视图的SQL语句："
        '
        'txtSql
        '
        Me.txtSql.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSql.CustomButton.Image = Nothing
        Me.txtSql.CustomButton.Location = New System.Drawing.Point(317, 2)
        Me.txtSql.CustomButton.Name = ""
        Me.txtSql.CustomButton.Size = New System.Drawing.Size(433, 433)
        Me.txtSql.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.txtSql.CustomButton.TabIndex = 1
        Me.txtSql.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.txtSql.CustomButton.UseSelectable = True
        Me.txtSql.CustomButton.Visible = False
        Me.txtSql.FontSize = MetroFramework.MetroTextBoxSize.Small
        Me.txtSql.Lines = New String(-1) {}
        Me.txtSql.Location = New System.Drawing.Point(8, 39)
        Me.txtSql.MaxLength = 100000
        Me.txtSql.Multiline = True
        Me.txtSql.Name = "txtSql"
        Me.txtSql.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.txtSql.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtSql.SelectedText = ""
        Me.txtSql.SelectionLength = 0
        Me.txtSql.SelectionStart = 0
        Me.txtSql.ShortcutsEnabled = True
        Me.txtSql.Size = New System.Drawing.Size(753, 438)
        Me.txtSql.TabIndex = 10
        Me.txtSql.UseSelectable = True
        Me.txtSql.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.txtSql.WaterMarkFont = New System.Drawing.Font("微软雅黑", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        Me.txtSql.WordWrap = True
        '
        'P2
        '
        Me.P2.BackColor = System.Drawing.SystemColors.Window
        Me.P2.Controls.Add(Me.Label5)
        Me.P2.Controls.Add(Me.grdAcl)
        Me.P2.Location = New System.Drawing.Point(4, 22)
        Me.P2.Name = "P2"
        Me.P2.Size = New System.Drawing.Size(769, 480)
        Me.P2.TabIndex = 2
        Me.P2.Tag = "R37005"
        Me.P2.Text = "设计者权限"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(8, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(425, 17)
        Me.Label5.TabIndex = 16
        Me.Label5.Tag = "37011"
        Me.Label5.Text = "37011指定除本人外的其他设计者，对本视图拥有的权限："
        '
        'P3
        '
        Me.P3.Controls.Add(Me.txtRemark)
        Me.P3.Location = New System.Drawing.Point(4, 22)
        Me.P3.Name = "P3"
        Me.P3.Size = New System.Drawing.Size(769, 480)
        Me.P3.TabIndex = 3
        Me.P3.Tag = "37041"
        Me.P3.Text = "备注"
        '
        'txtRemark
        '
        Me.txtRemark.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRemark.Location = New System.Drawing.Point(0, 0)
        Me.txtRemark.Name = "txtRemark"
        Me.txtRemark.Size = New System.Drawing.Size(766, 477)
        Me.txtRemark.TabIndex = 0
        Me.txtRemark.Text = ""
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(14, 110)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(119, 20)
        Me.Label2.TabIndex = 13
        Me.Label2.Tag = "37003"
        Me.Label2.Text = "定义方式：37003"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(14, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(119, 20)
        Me.Label1.TabIndex = 12
        Me.Label1.Tag = "37002"
        Me.Label1.Text = "视图名称：37002"
        '
        'cmdSaveAs
        '
        Me.cmdSaveAs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdSaveAs.Location = New System.Drawing.Point(14, 653)
        Me.cmdSaveAs.Name = "cmdSaveAs"
        Me.cmdSaveAs.Size = New System.Drawing.Size(93, 25)
        Me.cmdSaveAs.TabIndex = 14
        Me.cmdSaveAs.Tag = "37037"
        Me.cmdSaveAs.Text = "另存为..."
        Me.cmdSaveAs.UseSelectable = True
        '
        'lblClass
        '
        Me.lblClass.AutoSize = True
        Me.lblClass.BackColor = System.Drawing.Color.Transparent
        Me.lblClass.Location = New System.Drawing.Point(14, 77)
        Me.lblClass.Name = "lblClass"
        Me.lblClass.Size = New System.Drawing.Size(79, 20)
        Me.lblClass.TabIndex = 15
        Me.lblClass.Tag = "R37039"
        Me.lblClass.Text = "视图分类："
        '
        'txtClass
        '
        Me.txtClass.CustomButton.Image = Nothing
        Me.txtClass.CustomButton.Location = New System.Drawing.Point(309, 1)
        Me.txtClass.CustomButton.Name = ""
        Me.txtClass.CustomButton.Size = New System.Drawing.Size(23, 23)
        Me.txtClass.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.txtClass.CustomButton.TabIndex = 1
        Me.txtClass.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.txtClass.CustomButton.UseSelectable = True
        Me.txtClass.CustomButton.Visible = False
        Me.txtClass.Lines = New String(-1) {}
        Me.txtClass.Location = New System.Drawing.Point(102, 75)
        Me.txtClass.MaxLength = 32767
        Me.txtClass.Name = "txtClass"
        Me.txtClass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.txtClass.ReadOnly = True
        Me.txtClass.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.txtClass.SelectedText = ""
        Me.txtClass.SelectionLength = 0
        Me.txtClass.SelectionStart = 0
        Me.txtClass.ShortcutsEnabled = True
        Me.txtClass.Size = New System.Drawing.Size(333, 25)
        Me.txtClass.TabIndex = 16
        Me.txtClass.UseSelectable = True
        Me.txtClass.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.txtClass.WaterMarkFont = New System.Drawing.Font("微软雅黑", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        Me.txtClass.WordWrap = True
        '
        'btnSelectClass
        '
        Me.btnSelectClass.Location = New System.Drawing.Point(441, 75)
        Me.btnSelectClass.Name = "btnSelectClass"
        Me.btnSelectClass.Size = New System.Drawing.Size(33, 25)
        Me.btnSelectClass.TabIndex = 17
        Me.btnSelectClass.Text = "..."
        Me.btnSelectClass.UseSelectable = True
        '
        'cboDirectSql
        '
        Me.cboDirectSql.DisplayMember = "text"
        Me.cboDirectSql.Font = New System.Drawing.Font("微软雅黑", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(134, Byte))
        Me.cboDirectSql.ItemData = Nothing
        Me.cboDirectSql.ItemHeight = 22
        Me.cboDirectSql.Location = New System.Drawing.Point(102, 106)
        Me.cboDirectSql.Name = "cboDirectSql"
        Me.cboDirectSql.Size = New System.Drawing.Size(333, 28)
        Me.cboDirectSql.TabIndex = 1
        Me.cboDirectSql.UseSelectable = True
        Me.cboDirectSql.ValueMember = "item"
        '
        'grdFields
        '
        Me.grdFields.AllowDrop = True
        Me.grdFields.AllowUserToAddRows = False
        Me.grdFields.AllowUserToDeleteRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(247, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.grdFields.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.grdFields.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdFields.AutoSort = False
        Me.grdFields.BackgroundColor = System.Drawing.SystemColors.Window
        Me.grdFields.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.grdFields.CanPaste2Popup = True
        Me.grdFields.ChkMultiSelect = True
        Me.grdFields.ClickCellToChecked = False
        Me.grdFields.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle4.Font = New System.Drawing.Font("微软雅黑", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(134, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.grdFields.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.grdFields.ColumnHeadersHeight = 30
        Me.grdFields.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("微软雅黑", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(134, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdFields.DefaultCellStyle = DataGridViewCellStyle2
        Me.grdFields.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.grdFields.GridColor = System.Drawing.SystemColors.Control
        Me.grdFields.ImageValue = Nothing
        Me.grdFields.Location = New System.Drawing.Point(84, 159)
        Me.grdFields.MultiSelectChecked = False
        Me.grdFields.Name = "grdFields"
        DataGridViewCellStyle5.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle5.Font = New System.Drawing.Font("微软雅黑", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(134, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.grdFields.RowHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.grdFields.RowHeadersWidth = 30
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        Me.grdFields.RowsDefaultCellStyle = DataGridViewCellStyle3
        Me.grdFields.RowTemplate.Height = 23
        Me.grdFields.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdFields.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdFields.Size = New System.Drawing.Size(590, 265)
        Me.grdFields.TabIndex = 19
        Me.grdFields.Value = Nothing
        Me.grdFields.ValueIsIcon = False
        '
        'grdFilter
        '
        Me.grdFilter.AllowUserToAddRows = False
        Me.grdFilter.AllowUserToDeleteRows = False
        DataGridViewCellStyle6.BackColor = System.Drawing.Color.FromArgb(CType(CType(247, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.grdFilter.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle6
        Me.grdFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdFilter.AutoSort = False
        Me.grdFilter.BackgroundColor = System.Drawing.SystemColors.Window
        Me.grdFilter.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.grdFilter.CanPaste2Popup = False
        Me.grdFilter.ChkMultiSelect = True
        Me.grdFilter.ClickCellToChecked = True
        Me.grdFilter.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle11.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle11.Font = New System.Drawing.Font("微软雅黑", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(134, Byte))
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.grdFilter.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle11
        Me.grdFilter.ColumnHeadersHeight = 30
        Me.grdFilter.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle12.Font = New System.Drawing.Font("微软雅黑", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(134, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdFilter.DefaultCellStyle = DataGridViewCellStyle12
        Me.grdFilter.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.grdFilter.GridColor = System.Drawing.SystemColors.Control
        Me.grdFilter.ImageValue = Nothing
        Me.grdFilter.Location = New System.Drawing.Point(84, 45)
        Me.grdFilter.MultiSelectChecked = False
        Me.grdFilter.Name = "grdFilter"
        DataGridViewCellStyle9.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle9.Font = New System.Drawing.Font("微软雅黑", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(134, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.grdFilter.RowHeadersDefaultCellStyle = DataGridViewCellStyle9
        Me.grdFilter.RowHeadersWidth = 30
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Window
        Me.grdFilter.RowsDefaultCellStyle = DataGridViewCellStyle13
        Me.grdFilter.RowTemplate.Height = 23
        Me.grdFilter.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdFilter.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdFilter.Size = New System.Drawing.Size(590, 108)
        Me.grdFilter.TabIndex = 18
        Me.grdFilter.Value = Nothing
        Me.grdFilter.ValueIsIcon = False
        '
        'grdAcl
        '
        Me.grdAcl.AllowUserToAddRows = False
        Me.grdAcl.AllowUserToDeleteRows = False
        DataGridViewCellStyle7.BackColor = System.Drawing.Color.FromArgb(CType(CType(247, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.grdAcl.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle7
        Me.grdAcl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdAcl.AutoSort = False
        Me.grdAcl.BackgroundColor = System.Drawing.SystemColors.Window
        Me.grdAcl.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.grdAcl.CanPaste2Popup = False
        Me.grdAcl.ChkMultiSelect = True
        Me.grdAcl.ClickCellToChecked = True
        Me.grdAcl.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle10.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle10.Font = New System.Drawing.Font("微软雅黑", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(134, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.grdAcl.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle10
        Me.grdAcl.ColumnHeadersHeight = 30
        Me.grdAcl.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle8.Font = New System.Drawing.Font("微软雅黑", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(134, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdAcl.DefaultCellStyle = DataGridViewCellStyle8
        Me.grdAcl.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.grdAcl.GridColor = System.Drawing.SystemColors.Control
        Me.grdAcl.ImageValue = Nothing
        Me.grdAcl.Location = New System.Drawing.Point(8, 39)
        Me.grdAcl.MultiSelectChecked = False
        Me.grdAcl.Name = "grdAcl"
        DataGridViewCellStyle14.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle14.Font = New System.Drawing.Font("微软雅黑", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(134, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.grdAcl.RowHeadersDefaultCellStyle = DataGridViewCellStyle14
        Me.grdAcl.RowHeadersWidth = 30
        DataGridViewCellStyle15.BackColor = System.Drawing.SystemColors.Window
        Me.grdAcl.RowsDefaultCellStyle = DataGridViewCellStyle15
        Me.grdAcl.RowTemplate.Height = 23
        Me.grdAcl.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdAcl.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdAcl.Size = New System.Drawing.Size(753, 438)
        Me.grdAcl.TabIndex = 11
        Me.grdAcl.Value = Nothing
        Me.grdAcl.ValueIsIcon = False
        '
        'frmDgn_View
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(803, 690)
        Me.Controls.Add(Me.btnSelectClass)
        Me.Controls.Add(Me.txtClass)
        Me.Controls.Add(Me.lblClass)
        Me.Controls.Add(Me.cmdSaveAs)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.cboDirectSql)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.Stab)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = True
        Me.MinimizeBox = True
        Me.MinimumSize = New System.Drawing.Size(579, 519)
        Me.Name = "frmDgn_View"
        Me.Padding = New System.Windows.Forms.Padding(80, 120, 80, 80)
        Me.Tag = "R37000"
        Me.Text = "视图定义37000"
        Me.Stab.ResumeLayout(False)
        Me.P0.ResumeLayout(False)
        Me.P0.PerformLayout()
        Me.P00.ResumeLayout(False)
        Me.P00.PerformLayout()
        Me.P1.ResumeLayout(False)
        Me.P1.PerformLayout()
        Me.P2.ResumeLayout(False)
        Me.P3.ResumeLayout(False)
        CType(Me.grdFields, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdFilter, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdAcl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
