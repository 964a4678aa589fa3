<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDat_DataFilter
    Inherits BaseDialogForm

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

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.UoDataFilter = New uo_DataFilter()
        Me.btnApp = New MetroFramework.Controls.MetroButton()
        Me.btnCancel = New MetroFramework.Controls.MetroButton()
        Me.btnOk = New MetroFramework.Controls.MetroButton()
        Me.btnManage = New MetroFramework.Controls.MetroButton()
        Me.SuspendLayout()
        '
        'UoDataFilter
        '
        Me.UoDataFilter.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UoDataFilter.BackColor = System.Drawing.SystemColors.Control
        Me.UoDataFilter.Location = New System.Drawing.Point(8, 30)
        Me.UoDataFilter.Margin = New System.Windows.Forms.Padding(0)
        Me.UoDataFilter.Name = "UoDataFilter"
        Me.UoDataFilter.Size = New System.Drawing.Size(802, 449)
        Me.UoDataFilter.TabIndex = 0
        '
        'btnApp
        '
        Me.btnApp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnApp.Highlight = True
        Me.btnApp.Location = New System.Drawing.Point(654, 492)
        Me.btnApp.Name = "btnApp"
        Me.btnApp.Size = New System.Drawing.Size(75, 25)
        Me.btnApp.TabIndex = 2
        Me.btnApp.Tag = "27507"
        Me.btnApp.Text = "应用"
        Me.btnApp.UseSelectable = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(735, 492)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 25)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Tag = "2"
        Me.btnCancel.Text = "取消"
        Me.btnCancel.UseSelectable = True
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnOk.Location = New System.Drawing.Point(8, 492)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(177, 25)
        Me.btnOk.TabIndex = 6
        Me.btnOk.Tag = "27557"
        Me.btnOk.Text = "保存以供重复使用..."
        Me.btnOk.UseSelectable = True
        '
        'btnManage
        '
        Me.btnManage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnManage.Location = New System.Drawing.Point(191, 492)
        Me.btnManage.Name = "btnManage"
        Me.btnManage.Size = New System.Drawing.Size(118, 25)
        Me.btnManage.TabIndex = 7
        Me.btnManage.Tag = "27504"
        Me.btnManage.Text = "查询管理"
        Me.btnManage.UseSelectable = True
        '
        'frmDat_DataFilter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.ClientSize = New System.Drawing.Size(820, 529)
        Me.Controls.Add(Me.btnManage)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnApp)
        Me.Controls.Add(Me.UoDataFilter)
        Me.MaximizeBox = True
        Me.Name = "frmDat_DataFilter"
        Me.Resizable = False
        Me.Tag = "27500"
        Me.Text = "数据查询条件"
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents UoDataFilter As uo_DataFilter
    Private WithEvents btnApp As MetroFramework.Controls.MetroButton
    Private WithEvents btnCancel As MetroFramework.Controls.MetroButton
    Private WithEvents btnOk As MetroFramework.Controls.MetroButton
    Private WithEvents btnManage As MetroFramework.Controls.MetroButton
End Class
