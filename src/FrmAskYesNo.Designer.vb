<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAskYesNo
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents LblMsg As System.Windows.Forms.Label
    Friend WithEvents CmdYes As System.Windows.Forms.Button
    Friend WithEvents CmdNo As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LblMsg = New System.Windows.Forms.Label
        Me.CmdYes = New System.Windows.Forms.Button
        Me.CmdNo = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'LblMsg
        '
        Me.LblMsg.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMsg.Location = New System.Drawing.Point(12, 12)
        Me.LblMsg.Name = "LblMsg"
        Me.LblMsg.Size = New System.Drawing.Size(296, 50)
        Me.LblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CmdYes
        '
        Me.CmdYes.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.CmdYes.Location = New System.Drawing.Point(72, 72)
        Me.CmdYes.Name = "CmdYes"
        Me.CmdYes.Size = New System.Drawing.Size(80, 26)
        Me.CmdYes.TabIndex = 0
        Me.CmdYes.Text = "&Yes"
        '
        'CmdNo
        '
        Me.CmdNo.DialogResult = System.Windows.Forms.DialogResult.No
        Me.CmdNo.Location = New System.Drawing.Point(168, 72)
        Me.CmdNo.Name = "CmdNo"
        Me.CmdNo.Size = New System.Drawing.Size(80, 26)
        Me.CmdNo.TabIndex = 1
        Me.CmdNo.Text = "&No"
        '
        'FrmAskYesNo
        '
        Me.AcceptButton = Me.CmdYes
        Me.CancelButton = Me.CmdNo
        Me.ClientSize = New System.Drawing.Size(320, 110)
        Me.Controls.Add(Me.CmdNo)
        Me.Controls.Add(Me.CmdYes)
        Me.Controls.Add(Me.LblMsg)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmAskYesNo"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub
End Class
