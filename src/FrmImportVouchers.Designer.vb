<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmImportVouchers
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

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

    ''' <summary>
    ''' Each voucher type box holds in its Tag the source voucher type it stands for, and its text
    ''' is that type's target name (GetVchType2Name).
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.TopPicture = New System.Windows.Forms.PictureBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.lblTitle = New System.Windows.Forms.Label
        Me.lblCompName = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtStartDate = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtEndDate = New System.Windows.Forms.TextBox
        Me.CmdSelectAll = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.CmdSelectInv = New System.Windows.Forms.CheckBox
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape
        Me.CheckBoxInv1 = New System.Windows.Forms.CheckBox
        Me.CheckBoxInv2 = New System.Windows.Forms.CheckBox
        Me.CheckBoxInv3 = New System.Windows.Forms.CheckBox
        Me.CheckBoxInv4 = New System.Windows.Forms.CheckBox
        Me.CheckBoxInv5 = New System.Windows.Forms.CheckBox
        Me.CheckBoxInv6 = New System.Windows.Forms.CheckBox
        Me.CheckBoxInv7 = New System.Windows.Forms.CheckBox
        Me.CheckBoxInv8 = New System.Windows.Forms.CheckBox
        Me.CheckBoxInv9 = New System.Windows.Forms.CheckBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.CmdSelectAcc = New System.Windows.Forms.CheckBox
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape
        Me.CheckBoxAcc1 = New System.Windows.Forms.CheckBox
        Me.CheckBoxAcc2 = New System.Windows.Forms.CheckBox
        Me.CheckBoxAcc3 = New System.Windows.Forms.CheckBox
        Me.CheckBoxAcc4 = New System.Windows.Forms.CheckBox
        Me.CheckBoxAcc5 = New System.Windows.Forms.CheckBox
        Me.CheckBoxAcc6 = New System.Windows.Forms.CheckBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.CmdSelectFeature = New System.Windows.Forms.CheckBox
        Me.ShapeContainer3 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape
        Me.CheckBoxOrd1 = New System.Windows.Forms.CheckBox
        Me.CheckBoxOrd2 = New System.Windows.Forms.CheckBox
        Me.CheckBoxOrd3 = New System.Windows.Forms.CheckBox
        Me.CheckBoxOrd4 = New System.Windows.Forms.CheckBox
        Me.RadioButton2 = New System.Windows.Forms.RadioButton
        Me.RadioButton1 = New System.Windows.Forms.RadioButton
        Me.CheckReGen = New System.Windows.Forms.CheckBox
        Me.ChBoxFifoJob = New System.Windows.Forms.CheckBox
        Me.lblStatus = New System.Windows.Forms.Label
        Me.lblVchDetails = New System.Windows.Forms.Label
        Me.lblVchDate = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.ProgressBar2 = New System.Windows.Forms.ProgressBar
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.CmdSave = New System.Windows.Forms.Button
        Me.CmdQuit = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        CType(Me.TopPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'TopPicture, PictureBox1, lblTitle, lblCompName
        '
        Me.TopPicture.BackColor = System.Drawing.Color.SteelBlue
        Me.TopPicture.Location = New System.Drawing.Point(0, 0)
        Me.TopPicture.Name = "TopPicture"
        Me.TopPicture.Size = New System.Drawing.Size(900, 40)
        Me.PictureBox1.BackColor = System.Drawing.Color.SteelBlue
        Me.PictureBox1.Location = New System.Drawing.Point(0, 40)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(900, 2)
        Me.lblTitle.BackColor = System.Drawing.Color.SteelBlue
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(12, 9)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(400, 22)
        Me.lblTitle.Text = "Import Vouchers"
        Me.lblCompName.Location = New System.Drawing.Point(0, 46)
        Me.lblCompName.Name = "lblCompName"
        Me.lblCompName.Size = New System.Drawing.Size(900, 18)
        '
        'Label4, txtStartDate, Label5, txtEndDate, CmdSelectAll
        '
        Me.Label4.Location = New System.Drawing.Point(12, 73)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(75, 18)
        Me.Label4.Text = "Start Date"
        Me.txtStartDate.Location = New System.Drawing.Point(90, 70)
        Me.txtStartDate.Name = "txtStartDate"
        Me.txtStartDate.Size = New System.Drawing.Size(100, 20)
        Me.txtStartDate.TabIndex = 0
        Me.Label5.Location = New System.Drawing.Point(210, 73)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(75, 18)
        Me.Label5.Text = "End Date"
        Me.txtEndDate.Location = New System.Drawing.Point(288, 70)
        Me.txtEndDate.Name = "txtEndDate"
        Me.txtEndDate.Size = New System.Drawing.Size(100, 20)
        Me.txtEndDate.TabIndex = 1
        Me.CmdSelectAll.Location = New System.Drawing.Point(420, 70)
        Me.CmdSelectAll.Name = "CmdSelectAll"
        Me.CmdSelectAll.Size = New System.Drawing.Size(200, 20)
        Me.CmdSelectAll.TabIndex = 2
        Me.CmdSelectAll.Text = "Select All (Alt+A)"
        '
        'GroupBox1: inventory vouchers
        '
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.CmdSelectInv, Me.ShapeContainer1, Me.CheckBoxInv1, Me.CheckBoxInv2, Me.CheckBoxInv3, Me.CheckBoxInv4, Me.CheckBoxInv5, Me.CheckBoxInv6, Me.CheckBoxInv7, Me.CheckBoxInv8, Me.CheckBoxInv9})
        Me.GroupBox1.Location = New System.Drawing.Point(12, 100)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(280, 300)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.Text = "Inventory Vouchers"
        Me.CmdSelectInv.Location = New System.Drawing.Point(10, 20)
        Me.CmdSelectInv.Name = "CmdSelectInv"
        Me.CmdSelectInv.Size = New System.Drawing.Size(250, 20)
        Me.CmdSelectInv.Text = "Select All"
        Me.ShapeContainer1.Location = New System.Drawing.Point(3, 42)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Size = New System.Drawing.Size(274, 4)
        Me.ShapeContainer1.Shapes.Add(Me.LineShape1)
        Me.LineShape1.Name = "LineShape1"
        Me.LineShape1.X1 = 0
        Me.LineShape1.X2 = 274
        Me.LineShape1.Y1 = 1
        Me.LineShape1.Y2 = 1
        SetVchTypeBox(Me.CheckBoxInv1, "CheckBoxInv1", 2, "Purchase", 50)
        SetVchTypeBox(Me.CheckBoxInv2, "CheckBoxInv2", 3, "Sales Return", 75)
        SetVchTypeBox(Me.CheckBoxInv3, "CheckBoxInv3", 4, "Material Received From Party", 100)
        SetVchTypeBox(Me.CheckBoxInv4, "CheckBoxInv4", 5, "Stock Transfer", 125)
        SetVchTypeBox(Me.CheckBoxInv5, "CheckBoxInv5", 6, "Production", 150)
        SetVchTypeBox(Me.CheckBoxInv6, "CheckBoxInv6", 8, "Stock Journal", 175)
        SetVchTypeBox(Me.CheckBoxInv7, "CheckBoxInv7", 9, "Sale", 200)
        SetVchTypeBox(Me.CheckBoxInv8, "CheckBoxInv8", 10, "Purchase Return", 225)
        SetVchTypeBox(Me.CheckBoxInv9, "CheckBoxInv9", 11, "Delivery Note", 250)
        '
        'GroupBox2: accounting vouchers
        '
        Me.GroupBox2.Controls.AddRange(New System.Windows.Forms.Control() {Me.CmdSelectAcc, Me.ShapeContainer2, Me.CheckBoxAcc1, Me.CheckBoxAcc2, Me.CheckBoxAcc3, Me.CheckBoxAcc4, Me.CheckBoxAcc5, Me.CheckBoxAcc6})
        Me.GroupBox2.Location = New System.Drawing.Point(305, 100)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(280, 300)
        Me.GroupBox2.TabIndex = 4
        Me.GroupBox2.Text = "Accounting Vouchers"
        Me.CmdSelectAcc.Location = New System.Drawing.Point(10, 20)
        Me.CmdSelectAcc.Name = "CmdSelectAcc"
        Me.CmdSelectAcc.Size = New System.Drawing.Size(250, 20)
        Me.CmdSelectAcc.Text = "Select All"
        Me.ShapeContainer2.Location = New System.Drawing.Point(3, 42)
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Size = New System.Drawing.Size(274, 4)
        Me.ShapeContainer2.Shapes.Add(Me.LineShape2)
        Me.LineShape2.Name = "LineShape2"
        Me.LineShape2.X1 = 0
        Me.LineShape2.X2 = 274
        Me.LineShape2.Y1 = 1
        Me.LineShape2.Y2 = 1
        SetVchTypeBox(Me.CheckBoxAcc1, "CheckBoxAcc1", 14, "Receipt", 50)
        SetVchTypeBox(Me.CheckBoxAcc2, "CheckBoxAcc2", 15, "Contra", 75)
        SetVchTypeBox(Me.CheckBoxAcc3, "CheckBoxAcc3", 16, "Journal", 100)
        SetVchTypeBox(Me.CheckBoxAcc4, "CheckBoxAcc4", 17, "Debit Note", 125)
        SetVchTypeBox(Me.CheckBoxAcc5, "CheckBoxAcc5", 18, "Credit Note", 150)
        SetVchTypeBox(Me.CheckBoxAcc6, "CheckBoxAcc6", 19, "Payment", 175)
        '
        'GroupBox3: orders and quotations
        '
        Me.GroupBox3.Controls.AddRange(New System.Windows.Forms.Control() {Me.CmdSelectFeature, Me.ShapeContainer3, Me.CheckBoxOrd1, Me.CheckBoxOrd2, Me.CheckBoxOrd3, Me.CheckBoxOrd4})
        Me.GroupBox3.Location = New System.Drawing.Point(598, 100)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(280, 300)
        Me.GroupBox3.TabIndex = 5
        Me.GroupBox3.Text = "Orders and Quotations"
        Me.CmdSelectFeature.Location = New System.Drawing.Point(10, 20)
        Me.CmdSelectFeature.Name = "CmdSelectFeature"
        Me.CmdSelectFeature.Size = New System.Drawing.Size(250, 20)
        Me.CmdSelectFeature.Text = "Select All"
        Me.ShapeContainer3.Location = New System.Drawing.Point(3, 42)
        Me.ShapeContainer3.Name = "ShapeContainer3"
        Me.ShapeContainer3.Size = New System.Drawing.Size(274, 4)
        Me.ShapeContainer3.Shapes.Add(Me.LineShape3)
        Me.LineShape3.Name = "LineShape3"
        Me.LineShape3.X1 = 0
        Me.LineShape3.X2 = 274
        Me.LineShape3.Y1 = 1
        Me.LineShape3.Y2 = 1
        SetVchTypeBox(Me.CheckBoxOrd1, "CheckBoxOrd1", 12, "Sales Order", 50)
        SetVchTypeBox(Me.CheckBoxOrd2, "CheckBoxOrd2", 13, "Purchase Order", 75)
        SetVchTypeBox(Me.CheckBoxOrd3, "CheckBoxOrd3", 26, "Sales Quotation", 100)
        SetVchTypeBox(Me.CheckBoxOrd4, "CheckBoxOrd4", 27, "Purchase Quotation", 125)
        '
        'RadioButton2 (skip), RadioButton1 (overwrite), CheckReGen, ChBoxFifoJob
        '
        Me.RadioButton2.Checked = True
        Me.RadioButton2.Location = New System.Drawing.Point(12, 410)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(280, 20)
        Me.RadioButton2.TabIndex = 6
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.Text = "Skip vouchers imported before"
        Me.RadioButton1.Location = New System.Drawing.Point(305, 410)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(280, 20)
        Me.RadioButton1.TabIndex = 7
        Me.RadioButton1.Text = "Overwrite vouchers imported before"
        Me.CheckReGen.Location = New System.Drawing.Point(12, 435)
        Me.CheckReGen.Name = "CheckReGen"
        Me.CheckReGen.Size = New System.Drawing.Size(280, 20)
        Me.CheckReGen.TabIndex = 8
        Me.CheckReGen.Text = "Don't regenerate vouchers after saving"
        Me.ChBoxFifoJob.Location = New System.Drawing.Point(305, 435)
        Me.ChBoxFifoJob.Name = "ChBoxFifoJob"
        Me.ChBoxFifoJob.Size = New System.Drawing.Size(280, 20)
        Me.ChBoxFifoJob.TabIndex = 9
        Me.ChBoxFifoJob.Text = "Adjust job work first in, first out"
        '
        'lblStatus, lblVchDetails, lblVchDate, ProgressBar1, ProgressBar2, ListBox1
        '
        Me.lblStatus.Location = New System.Drawing.Point(12, 462)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(866, 18)
        Me.lblStatus.Visible = False
        Me.lblVchDetails.Location = New System.Drawing.Point(12, 482)
        Me.lblVchDetails.Name = "lblVchDetails"
        Me.lblVchDetails.Size = New System.Drawing.Size(600, 18)
        Me.lblVchDate.Location = New System.Drawing.Point(620, 482)
        Me.lblVchDate.Name = "lblVchDate"
        Me.lblVchDate.Size = New System.Drawing.Size(258, 18)
        Me.ProgressBar1.Location = New System.Drawing.Point(12, 502)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(866, 16)
        Me.ProgressBar1.Visible = False
        Me.ProgressBar2.Location = New System.Drawing.Point(12, 522)
        Me.ProgressBar2.Name = "ProgressBar2"
        Me.ProgressBar2.Size = New System.Drawing.Size(866, 16)
        Me.ListBox1.Font = New System.Drawing.Font("Courier New", 8.25!)
        Me.ListBox1.HorizontalScrollbar = True
        Me.ListBox1.Location = New System.Drawing.Point(12, 544)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(866, 130)
        Me.ListBox1.TabIndex = 10
        '
        'CmdSave, CmdQuit
        '
        Me.CmdSave.Location = New System.Drawing.Point(668, 684)
        Me.CmdSave.Name = "CmdSave"
        Me.CmdSave.Size = New System.Drawing.Size(100, 26)
        Me.CmdSave.TabIndex = 11
        Me.CmdSave.Text = "&Import"
        Me.CmdQuit.Location = New System.Drawing.Point(778, 684)
        Me.CmdQuit.Name = "CmdQuit"
        Me.CmdQuit.Size = New System.Drawing.Size(100, 26)
        Me.CmdQuit.TabIndex = 12
        Me.CmdQuit.Text = "&Quit"
        '
        'FrmImportVouchers
        '
        Me.ClientSize = New System.Drawing.Size(890, 720)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblTitle, Me.TopPicture, Me.PictureBox1, Me.lblCompName, Me.Label4, Me.txtStartDate, Me.Label5, Me.txtEndDate, Me.CmdSelectAll, Me.GroupBox1, Me.GroupBox2, Me.GroupBox3, Me.RadioButton2, Me.RadioButton1, Me.CheckReGen, Me.ChBoxFifoJob, Me.lblStatus, Me.lblVchDetails, Me.lblVchDate, Me.ProgressBar1, Me.ProgressBar2, Me.ListBox1, Me.CmdSave, Me.CmdQuit})
        Me.KeyPreview = True
        Me.Name = "FrmImportVouchers"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Import Vouchers"
        CType(Me.TopPicture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Private Sub SetVchTypeBox(ByVal Box As System.Windows.Forms.CheckBox, ByVal BoxName As String, ByVal VchType As Integer, ByVal VchName As String, ByVal Top As Integer)
        Box.Location = New System.Drawing.Point(10, Top)
        Box.Name = BoxName
        Box.Size = New System.Drawing.Size(260, 20)
        Box.Tag = VchType
        Box.Text = VchName
    End Sub
End Class
