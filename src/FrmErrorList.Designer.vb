<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmErrorList
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents ListLog As System.Windows.Forms.ListView
    Friend WithEvents CmdClose As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ListLog = New System.Windows.Forms.ListView
        Me.CmdClose = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'ListLog
        '
        Me.ListLog.FullRowSelect = True
        Me.ListLog.GridLines = True
        Me.ListLog.Location = New System.Drawing.Point(12, 12)
        Me.ListLog.Name = "ListLog"
        Me.ListLog.Size = New System.Drawing.Size(760, 400)
        Me.ListLog.TabIndex = 0
        Me.ListLog.View = System.Windows.Forms.View.Details
        '
        'CmdClose
        '
        Me.CmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdClose.Location = New System.Drawing.Point(692, 422)
        Me.CmdClose.Name = "CmdClose"
        Me.CmdClose.Size = New System.Drawing.Size(80, 26)
        Me.CmdClose.TabIndex = 1
        Me.CmdClose.Text = "&Close"
        '
        'FrmErrorList
        '
        Me.CancelButton = Me.CmdClose
        Me.ClientSize = New System.Drawing.Size(784, 460)
        Me.Controls.Add(Me.CmdClose)
        Me.Controls.Add(Me.ListLog)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmErrorList"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub
End Class
