<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfigNotMatch
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents LblMsg As System.Windows.Forms.Label
    Friend WithEvents ListConfig As System.Windows.Forms.ListView
    Friend WithEvents ColSetting As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColExpected As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColTarget As System.Windows.Forms.ColumnHeader
    Friend WithEvents CmdClose As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LblMsg = New System.Windows.Forms.Label
        Me.ListConfig = New System.Windows.Forms.ListView
        Me.ColSetting = New System.Windows.Forms.ColumnHeader
        Me.ColExpected = New System.Windows.Forms.ColumnHeader
        Me.ColTarget = New System.Windows.Forms.ColumnHeader
        Me.CmdClose = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'LblMsg
        '
        Me.LblMsg.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMsg.Location = New System.Drawing.Point(12, 9)
        Me.LblMsg.Name = "LblMsg"
        Me.LblMsg.Size = New System.Drawing.Size(536, 36)
        '
        'ListConfig
        '
        Me.ListConfig.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColSetting, Me.ColExpected, Me.ColTarget})
        Me.ListConfig.FullRowSelect = True
        Me.ListConfig.GridLines = True
        Me.ListConfig.Location = New System.Drawing.Point(12, 48)
        Me.ListConfig.Name = "ListConfig"
        Me.ListConfig.Size = New System.Drawing.Size(536, 260)
        Me.ListConfig.TabIndex = 0
        Me.ListConfig.View = System.Windows.Forms.View.Details
        '
        'ColSetting
        '
        Me.ColSetting.Text = "Setting"
        Me.ColSetting.Width = 240
        '
        'ColExpected
        '
        Me.ColExpected.Text = "Required Value"
        Me.ColExpected.Width = 140
        '
        'ColTarget
        '
        Me.ColTarget.Text = "Target Company"
        Me.ColTarget.Width = 140
        '
        'CmdClose
        '
        Me.CmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdClose.Location = New System.Drawing.Point(468, 318)
        Me.CmdClose.Name = "CmdClose"
        Me.CmdClose.Size = New System.Drawing.Size(80, 26)
        Me.CmdClose.TabIndex = 1
        Me.CmdClose.Text = "&Close"
        '
        'FrmConfigNotMatch
        '
        Me.AcceptButton = Me.CmdClose
        Me.CancelButton = Me.CmdClose
        Me.ClientSize = New System.Drawing.Size(560, 356)
        Me.Controls.Add(Me.CmdClose)
        Me.Controls.Add(Me.ListConfig)
        Me.Controls.Add(Me.LblMsg)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmConfigNotMatch"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuration Not Matched"
        Me.ResumeLayout(False)

    End Sub
End Class
