<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class showBuy
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.labBuy = New System.Windows.Forms.Label
        Me.labCancel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'labBuy
        '
        Me.labBuy.BackColor = System.Drawing.Color.Transparent
        Me.labBuy.Image = My.Resources.Resources.buy
        Me.labBuy.Location = New System.Drawing.Point(76, 129)
        Me.labBuy.Name = "labBuy"
        Me.labBuy.Size = New System.Drawing.Size(102, 33)
        Me.labBuy.TabIndex = 0
        '
        'labCancel
        '
        Me.labCancel.BackColor = System.Drawing.Color.Transparent
        Me.labCancel.Image = My.Resources.Resources.cancel1
        Me.labCancel.Location = New System.Drawing.Point(188, 129)
        Me.labCancel.Name = "labCancel"
        Me.labCancel.Size = New System.Drawing.Size(70, 33)
        Me.labCancel.TabIndex = 0
        '
        'showBuy
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.BackgroundImage = My.Resources.Resources.yindao1
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(318, 171)
        Me.ControlBox = False
        Me.Controls.Add(Me.labCancel)
        Me.Controls.Add(Me.labBuy)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "showBuy"
        Me.Text = "showBuy"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents labBuy As System.Windows.Forms.Label
    Friend WithEvents labCancel As System.Windows.Forms.Label
End Class
