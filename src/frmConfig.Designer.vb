<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmConfig
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.grpMultiDisplay = New System.Windows.Forms.GroupBox()
        Me.radAllDisplay = New System.Windows.Forms.RadioButton()
        Me.radEveryDisplay = New System.Windows.Forms.RadioButton()
        Me.tabctrlDisplays = New System.Windows.Forms.TabControl()
        Me.tabctrlAllDisplay = New System.Windows.Forms.TabControl()
        Me.lblExPath = New System.Windows.Forms.Label()
        Me.txtExPath = New System.Windows.Forms.TextBox()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.cmdClear = New System.Windows.Forms.Button()
        Me.grpMultiDisplay.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.Location = New System.Drawing.Point(713, 474)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(80, 30)
        Me.cmdOk.TabIndex = 301
        Me.cmdOk.Text = "OK"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(799, 474)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(80, 30)
        Me.cmdCancel.TabIndex = 302
        Me.cmdCancel.Text = "キャンセル"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'grpMultiDisplay
        '
        Me.grpMultiDisplay.Controls.Add(Me.radAllDisplay)
        Me.grpMultiDisplay.Controls.Add(Me.radEveryDisplay)
        Me.grpMultiDisplay.Location = New System.Drawing.Point(14, 42)
        Me.grpMultiDisplay.Name = "grpMultiDisplay"
        Me.grpMultiDisplay.Size = New System.Drawing.Size(244, 62)
        Me.grpMultiDisplay.TabIndex = 4
        Me.grpMultiDisplay.TabStop = False
        Me.grpMultiDisplay.Text = "マルチディスプレイ対応"
        '
        'radAllDisplay
        '
        Me.radAllDisplay.AutoSize = True
        Me.radAllDisplay.Location = New System.Drawing.Point(6, 18)
        Me.radAllDisplay.Name = "radAllDisplay"
        Me.radAllDisplay.Size = New System.Drawing.Size(186, 16)
        Me.radAllDisplay.TabIndex = 5
        Me.radAllDisplay.TabStop = True
        Me.radAllDisplay.Text = "ディスプレイ全体として設定する(&M)"
        Me.radAllDisplay.UseVisualStyleBackColor = True
        '
        'radEveryDisplay
        '
        Me.radEveryDisplay.AutoSize = True
        Me.radEveryDisplay.Location = New System.Drawing.Point(6, 40)
        Me.radEveryDisplay.Name = "radEveryDisplay"
        Me.radEveryDisplay.Size = New System.Drawing.Size(155, 16)
        Me.radEveryDisplay.TabIndex = 6
        Me.radEveryDisplay.TabStop = True
        Me.radEveryDisplay.Text = "ディスプレイ毎に設定する(&E)"
        Me.radEveryDisplay.UseVisualStyleBackColor = True
        '
        'tabctrlDisplays
        '
        Me.tabctrlDisplays.Location = New System.Drawing.Point(14, 110)
        Me.tabctrlDisplays.Name = "tabctrlDisplays"
        Me.tabctrlDisplays.SelectedIndex = 0
        Me.tabctrlDisplays.Size = New System.Drawing.Size(868, 358)
        Me.tabctrlDisplays.TabIndex = 200
        '
        'tabctrlAllDisplay
        '
        Me.tabctrlAllDisplay.Location = New System.Drawing.Point(14, 110)
        Me.tabctrlAllDisplay.Name = "tabctrlAllDisplay"
        Me.tabctrlAllDisplay.SelectedIndex = 0
        Me.tabctrlAllDisplay.Size = New System.Drawing.Size(868, 358)
        Me.tabctrlAllDisplay.TabIndex = 100
        '
        'lblExPath
        '
        Me.lblExPath.AutoSize = True
        Me.lblExPath.Location = New System.Drawing.Point(12, 18)
        Me.lblExPath.Name = "lblExPath"
        Me.lblExPath.Size = New System.Drawing.Size(124, 12)
        Me.lblExPath.TabIndex = 0
        Me.lblExPath.Text = "スクリーンセーバーの場所:"
        '
        'txtExPath
        '
        Me.txtExPath.Location = New System.Drawing.Point(142, 15)
        Me.txtExPath.Name = "txtExPath"
        Me.txtExPath.ReadOnly = True
        Me.txtExPath.Size = New System.Drawing.Size(565, 19)
        Me.txtExPath.TabIndex = 1
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Location = New System.Drawing.Point(713, 12)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(80, 24)
        Me.cmdBrowse.TabIndex = 2
        Me.cmdBrowse.Text = "参照(&B)..."
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'cmdClear
        '
        Me.cmdClear.Location = New System.Drawing.Point(799, 12)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(80, 24)
        Me.cmdClear.TabIndex = 3
        Me.cmdClear.Text = "クリア(&C)"
        Me.cmdClear.UseVisualStyleBackColor = True
        '
        'frmConfig
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(891, 516)
        Me.Controls.Add(Me.cmdClear)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.txtExPath)
        Me.Controls.Add(Me.lblExPath)
        Me.Controls.Add(Me.tabctrlAllDisplay)
        Me.Controls.Add(Me.grpMultiDisplay)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.tabctrlDisplays)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfig"
        Me.grpMultiDisplay.ResumeLayout(False)
        Me.grpMultiDisplay.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents grpMultiDisplay As System.Windows.Forms.GroupBox
    Friend WithEvents radAllDisplay As System.Windows.Forms.RadioButton
    Friend WithEvents radEveryDisplay As System.Windows.Forms.RadioButton
    Friend WithEvents tabctrlDisplays As System.Windows.Forms.TabControl
    Friend WithEvents tabctrlAllDisplay As System.Windows.Forms.TabControl
    Friend WithEvents lblExPath As System.Windows.Forms.Label
    Friend WithEvents txtExPath As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents cmdClear As System.Windows.Forms.Button
End Class
