<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDgn_AttchFldCompute
    Inherits ObtaTor.BaseDialogForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdCancel = New MetroFramework.Controls.MetroButton()
        Me.cmdOk = New MetroFramework.Controls.MetroButton()
        Me.txtName = New MetroFramework.Controls.MetroTextBox()
        Me.MetroLabel1 = New MetroFramework.Controls.MetroLabel()
        Me.txtExpr = New MetroFramework.Controls.MetroTextBox()
        Me.MetroLabel2 = New MetroFramework.Controls.MetroLabel()
        Me.btnExpr = New MetroFramework.Controls.MetroButton()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(534, 358)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(86, 25)
        Me.cmdCancel.TabIndex = 12
        Me.cmdCancel.Tag = "2"
        Me.cmdCancel.Text = "取消"
        Me.cmdCancel.UseSelectable = True
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(442, 358)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(86, 25)
        Me.cmdOk.TabIndex = 11
        Me.cmdOk.Tag = "1"
        Me.cmdOk.Text = "确定"
        Me.cmdOk.UseSelectable = True
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        '
        '
        '
        Me.txtName.CustomButton.Image = Nothing
        Me.txtName.CustomButton.Location = New System.Drawing.Point(474, 1)
        Me.txtName.CustomButton.Name = ""
        Me.txtName.CustomButton.Size = New System.Drawing.Size(23, 23)
        Me.txtName.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.txtName.CustomButton.TabIndex = 1
        Me.txtName.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.txtName.CustomButton.UseSelectable = True
        Me.txtName.CustomButton.Visible = False
        Me.txtName.Lines = New String(-1) {}
        Me.txtName.Location = New System.Drawing.Point(122, 46)
        Me.txtName.MaxLength = 32767
        Me.txtName.Name = "txtName"
        Me.txtName.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.txtName.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.txtName.SelectedText = ""
        Me.txtName.SelectionLength = 0
        Me.txtName.SelectionStart = 0
        Me.txtName.ShortcutsEnabled = True
        Me.txtName.Size = New System.Drawing.Size(498, 25)
        Me.txtName.TabIndex = 1
        Me.txtName.UseSelectable = True
        Me.txtName.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.txtName.WaterMarkFont = New System.Drawing.Font("微软雅黑", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        Me.txtName.WordWrap = True
        '
        'MetroLabel1
        '
        Me.MetroLabel1.AutoSize = True
        Me.MetroLabel1.BackColor = System.Drawing.Color.Transparent
        Me.MetroLabel1.Cursor = System.Windows.Forms.Cursors.Default
        Me.MetroLabel1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MetroLabel1.Location = New System.Drawing.Point(23, 46)
        Me.MetroLabel1.Name = "MetroLabel1"
        Me.MetroLabel1.Size = New System.Drawing.Size(65, 20)
        Me.MetroLabel1.TabIndex = 13
        Me.MetroLabel1.Tag = "87201"
        Me.MetroLabel1.Text = "字段名："
        '
        'txtExpr
        '
        Me.txtExpr.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        '
        '
        '
        Me.txtExpr.CustomButton.Image = Nothing
        Me.txtExpr.CustomButton.Location = New System.Drawing.Point(300, 1)
        Me.txtExpr.CustomButton.Name = ""
        Me.txtExpr.CustomButton.Size = New System.Drawing.Size(197, 197)
        Me.txtExpr.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.txtExpr.CustomButton.TabIndex = 1
        Me.txtExpr.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.txtExpr.CustomButton.UseSelectable = True
        Me.txtExpr.CustomButton.Visible = False
        Me.txtExpr.Lines = New String(-1) {}
        Me.txtExpr.Location = New System.Drawing.Point(122, 91)
        Me.txtExpr.MaxLength = 32767
        Me.txtExpr.Multiline = True
        Me.txtExpr.Name = "txtExpr"
        Me.txtExpr.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.txtExpr.ReadOnly = True
        Me.txtExpr.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.txtExpr.SelectedText = ""
        Me.txtExpr.SelectionLength = 0
        Me.txtExpr.SelectionStart = 0
        Me.txtExpr.ShortcutsEnabled = True
        Me.txtExpr.Size = New System.Drawing.Size(498, 199)
        Me.txtExpr.TabIndex = 2
        Me.txtExpr.UseSelectable = True
        Me.txtExpr.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.txtExpr.WaterMarkFont = New System.Drawing.Font("微软雅黑", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        Me.txtExpr.WordWrap = True
        '
        'MetroLabel2
        '
        Me.MetroLabel2.AutoSize = True
        Me.MetroLabel2.BackColor = System.Drawing.Color.Transparent
        Me.MetroLabel2.Cursor = System.Windows.Forms.Cursors.Default
        Me.MetroLabel2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MetroLabel2.Location = New System.Drawing.Point(23, 91)
        Me.MetroLabel2.Name = "MetroLabel2"
        Me.MetroLabel2.Size = New System.Drawing.Size(79, 20)
        Me.MetroLabel2.TabIndex = 15
        Me.MetroLabel2.Tag = "87202"
        Me.MetroLabel2.Text = "计算公式："
        '
        'btnExpr
        '
        Me.btnExpr.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnExpr.BackColor = System.Drawing.SystemColors.Control
        Me.btnExpr.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnExpr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnExpr.Location = New System.Drawing.Point(122, 298)
        Me.btnExpr.Name = "btnExpr"
        Me.btnExpr.Size = New System.Drawing.Size(86, 25)
        Me.btnExpr.TabIndex = 3
        Me.btnExpr.Tag = "R87203"
        Me.btnExpr.Text = "表达式..."
        Me.btnExpr.UseSelectable = True
        '
        'frmDgn_AttchFldCompute
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(643, 406)
        Me.Controls.Add(Me.txtExpr)
        Me.Controls.Add(Me.MetroLabel2)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.MetroLabel1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.btnExpr)
        Me.Controls.Add(Me.cmdOk)
        Me.MaximizeBox = True
        Me.MinimumSize = New System.Drawing.Size(643, 406)
        Me.Name = "frmDgn_AttchFldCompute"
        Me.Tag = "87200"
        Me.Text = "计算字段"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents cmdCancel As MetroFramework.Controls.MetroButton
    Private WithEvents cmdOk As MetroFramework.Controls.MetroButton
    Private WithEvents txtName As MetroFramework.Controls.MetroTextBox
    Private WithEvents MetroLabel1 As MetroFramework.Controls.MetroLabel
    Private WithEvents txtExpr As MetroFramework.Controls.MetroTextBox
    Private WithEvents MetroLabel2 As MetroFramework.Controls.MetroLabel
    Private WithEvents btnExpr As MetroFramework.Controls.MetroButton
End Class
