<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucConfig
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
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
        Me.lblScreens = New System.Windows.Forms.Label()
        Me.cboScreens = New System.Windows.Forms.ComboBox()
        Me.pnlSavers = New System.Windows.Forms.Panel()
        Me.SuspendLayout()
        '
        'lblScreens
        '
        Me.lblScreens.AutoSize = True
        Me.lblScreens.Location = New System.Drawing.Point(8, 12)
        Me.lblScreens.Name = "lblScreens"
        Me.lblScreens.Size = New System.Drawing.Size(65, 12)
        Me.lblScreens.TabIndex = 0
        Me.lblScreens.Text = "画面分割数:"
        '
        'cboScreens
        '
        Me.cboScreens.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboScreens.FormattingEnabled = True
        Me.cboScreens.Items.AddRange(New Object() {"1", "2", "4", "6", "8", "9", "10", "13", "16"})
        Me.cboScreens.Location = New System.Drawing.Point(88, 9)
        Me.cboScreens.Name = "cboScreens"
        Me.cboScreens.Size = New System.Drawing.Size(80, 20)
        Me.cboScreens.TabIndex = 1
        '
        'pnlSavers
        '
        Me.pnlSavers.Location = New System.Drawing.Point(8, 40)
        Me.pnlSavers.Name = "pnlSavers"
        Me.pnlSavers.Size = New System.Drawing.Size(844, 284)
        Me.pnlSavers.TabIndex = 2
        '
        'ucConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlSavers)
        Me.Controls.Add(Me.cboScreens)
        Me.Controls.Add(Me.lblScreens)
        Me.Name = "ucConfig"
        Me.Size = New System.Drawing.Size(860, 332)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblScreens As System.Windows.Forms.Label
    Friend WithEvents cboScreens As System.Windows.Forms.ComboBox
    Friend WithEvents pnlSavers As System.Windows.Forms.Panel
End Class
