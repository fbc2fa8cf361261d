Partial Class FrmImportMasters
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.CmdSave = New System.Windows.Forms.Button
        Me.CmdQuit = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lblTitle = New System.Windows.Forms.Label
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.CheckBox3 = New System.Windows.Forms.CheckBox
        Me.CheckBox4 = New System.Windows.Forms.CheckBox
        Me.CheckBox5 = New System.Windows.Forms.CheckBox
        Me.ListAGrp = New System.Windows.Forms.ComboBox
        Me.ListACC = New System.Windows.Forms.ComboBox
        Me.ListIGrp = New System.Windows.Forms.ComboBox
        Me.ListItem = New System.Windows.Forms.ComboBox
        Me.ListItemUnit = New System.Windows.Forms.ComboBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button4 = New System.Windows.Forms.Button
        Me.Button5 = New System.Windows.Forms.Button
        Me.TopPicture = New System.Windows.Forms.PictureBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.lblStatus = New System.Windows.Forms.Label
        Me.Button6 = New System.Windows.Forms.Button
        Me.ListMCGroup = New System.Windows.Forms.ComboBox
        Me.CheckBox6 = New System.Windows.Forms.CheckBox
        Me.Button7 = New System.Windows.Forms.Button
        Me.ListMC = New System.Windows.Forms.ComboBox
        Me.CheckBox7 = New System.Windows.Forms.CheckBox
        Me.Button8 = New System.Windows.Forms.Button
        Me.ListTaxCat = New System.Windows.Forms.ComboBox
        Me.CheckBox8 = New System.Windows.Forms.CheckBox
        Me.Button9 = New System.Windows.Forms.Button
        Me.ListST = New System.Windows.Forms.ComboBox
        Me.CheckBox9 = New System.Windows.Forms.CheckBox
        Me.Button10 = New System.Windows.Forms.Button
        Me.ListPT = New System.Windows.Forms.ComboBox
        Me.CheckBox10 = New System.Windows.Forms.CheckBox
        Me.CheckBoxModify = New System.Windows.Forms.CheckBox
        Me.CheckBoxSelectAll = New System.Windows.Forms.CheckBox
        Me.lblCompName = New System.Windows.Forms.Label
        Me.CheckBox11 = New System.Windows.Forms.CheckBox
        Me.CheckBox12 = New System.Windows.Forms.CheckBox
        Me.CheckBox13 = New System.Windows.Forms.CheckBox
        Me.CheckBoxNew = New System.Windows.Forms.CheckBox
        Me.CmdMismatch = New System.Windows.Forms.Button
        Me.SkipACAlias = New System.Windows.Forms.CheckBox
        Me.SkipItemAlias = New System.Windows.Forms.CheckBox
        Me.txtDataDirectory = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.MasterBrows = New System.Windows.Forms.Button
        Me.FolderBrowserDialog2 = New System.Windows.Forms.FolderBrowserDialog
        Me.SkipItemOPBal = New System.Windows.Forms.CheckBox
        Me.SkipACOPBal = New System.Windows.Forms.CheckBox
        Me.AccVouBrows = New System.Windows.Forms.Button
        Me.txtDataACCVCH = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.VPayment = New System.Windows.Forms.CheckBox
        Me.CmdSaveAccVoucher = New System.Windows.Forms.Button
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.CmdSelectFeature = New System.Windows.Forms.CheckBox
        Me.ShapeContainer3 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.txtEndDate = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.txtStartDate = New System.Windows.Forms.TextBox
        Me.CheckPurchaseAccRtn = New System.Windows.Forms.CheckBox
        Me.CheckSaleAccRtn = New System.Windows.Forms.CheckBox
        Me.CheckPurcAcc = New System.Windows.Forms.CheckBox
        Me.CheckSaleAcc = New System.Windows.Forms.CheckBox
        Me.VACrNote = New System.Windows.Forms.CheckBox
        Me.VADrNote = New System.Windows.Forms.CheckBox
        Me.VContra = New System.Windows.Forms.CheckBox
        Me.VJournal = New System.Windows.Forms.CheckBox
        Me.VReceipt = New System.Windows.Forms.CheckBox
        Me.CheckBox22 = New System.Windows.Forms.CheckBox
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape
        Me.CheckBox25 = New System.Windows.Forms.CheckBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.txtDataInvVCH = New System.Windows.Forms.TextBox
        Me.InvVouBrows = New System.Windows.Forms.Button
        Me.CmdSaveInvVoucher = New System.Windows.Forms.Button
        Me.CheckSaleInv = New System.Windows.Forms.CheckBox
        Me.CheckPurcInv = New System.Windows.Forms.CheckBox
        Me.CheckSaleRtnInv = New System.Windows.Forms.CheckBox
        Me.CheckPurcRtnInv = New System.Windows.Forms.CheckBox
        Me.txtStartDateInv = New System.Windows.Forms.TextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.txtEndDateInv = New System.Windows.Forms.TextBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.VatEnable = New System.Windows.Forms.CheckBox
        Me.SkipDiscount = New System.Windows.Forms.CheckBox
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape
        CType(Me.TopPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.SuspendLayout()
        '
        'CmdSave
        '
        Me.CmdSave.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdSave.Location = New System.Drawing.Point(644, 86)
        Me.CmdSave.Name = "CmdSave"
        Me.CmdSave.Size = New System.Drawing.Size(168, 27)
        Me.CmdSave.TabIndex = 428
        Me.CmdSave.Text = "Export Master"
        Me.CmdSave.UseVisualStyleBackColor = True
        '
        'CmdQuit
        '
        Me.CmdQuit.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdQuit.Location = New System.Drawing.Point(611, 518)
        Me.CmdQuit.Name = "CmdQuit"
        Me.CmdQuit.Size = New System.Drawing.Size(76, 29)
        Me.CmdQuit.TabIndex = 429
        Me.CmdQuit.Text = "Quit"
        Me.CmdQuit.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.White
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 11.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(6, 30)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(564, 19)
        Me.lblTitle.TabIndex = 424
        Me.lblTitle.Text = "Export Masters"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.BackColor = System.Drawing.Color.White
        Me.CheckBox1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox1.Location = New System.Drawing.Point(141, 19)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(152, 20)
        Me.CheckBox1.TabIndex = 432
        Me.CheckBox1.Text = "Import Account Group"
        Me.CheckBox1.UseVisualStyleBackColor = False
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.BackColor = System.Drawing.Color.White
        Me.CheckBox2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox2.Location = New System.Drawing.Point(15, 19)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(120, 20)
        Me.CheckBox2.TabIndex = 433
        Me.CheckBox2.Text = "Import Accounts"
        Me.CheckBox2.UseVisualStyleBackColor = False
        '
        'CheckBox3
        '
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.BackColor = System.Drawing.Color.White
        Me.CheckBox3.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox3.Location = New System.Drawing.Point(141, 45)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(133, 20)
        Me.CheckBox3.TabIndex = 434
        Me.CheckBox3.Text = "Import Item Group"
        Me.CheckBox3.UseVisualStyleBackColor = False
        '
        'CheckBox4
        '
        Me.CheckBox4.AutoSize = True
        Me.CheckBox4.BackColor = System.Drawing.Color.White
        Me.CheckBox4.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox4.Location = New System.Drawing.Point(15, 45)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Size = New System.Drawing.Size(101, 20)
        Me.CheckBox4.TabIndex = 435
        Me.CheckBox4.Text = "Import Items"
        Me.CheckBox4.UseVisualStyleBackColor = False
        '
        'CheckBox5
        '
        Me.CheckBox5.AutoSize = True
        Me.CheckBox5.BackColor = System.Drawing.Color.White
        Me.CheckBox5.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox5.Location = New System.Drawing.Point(12, 579)
        Me.CheckBox5.Name = "CheckBox5"
        Me.CheckBox5.Size = New System.Drawing.Size(121, 20)
        Me.CheckBox5.TabIndex = 436
        Me.CheckBox5.Text = "Import Item Unit"
        Me.CheckBox5.UseVisualStyleBackColor = False
        Me.CheckBox5.Visible = False
        '
        'ListAGrp
        '
        Me.ListAGrp.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ListAGrp.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ListAGrp.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListAGrp.FormattingEnabled = True
        Me.ListAGrp.Items.AddRange(New Object() {"All Master", "Selected Master"})
        Me.ListAGrp.Location = New System.Drawing.Point(198, 553)
        Me.ListAGrp.Name = "ListAGrp"
        Me.ListAGrp.Size = New System.Drawing.Size(188, 24)
        Me.ListAGrp.TabIndex = 437
        Me.ListAGrp.Visible = False
        '
        'ListACC
        '
        Me.ListACC.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ListACC.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ListACC.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListACC.FormattingEnabled = True
        Me.ListACC.Items.AddRange(New Object() {"All Master", "Selected Master"})
        Me.ListACC.Location = New System.Drawing.Point(198, 583)
        Me.ListACC.Name = "ListACC"
        Me.ListACC.Size = New System.Drawing.Size(188, 24)
        Me.ListACC.TabIndex = 438
        Me.ListACC.Visible = False
        '
        'ListIGrp
        '
        Me.ListIGrp.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ListIGrp.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ListIGrp.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListIGrp.FormattingEnabled = True
        Me.ListIGrp.Items.AddRange(New Object() {"All Master", "Selected Master"})
        Me.ListIGrp.Location = New System.Drawing.Point(198, 613)
        Me.ListIGrp.Name = "ListIGrp"
        Me.ListIGrp.Size = New System.Drawing.Size(188, 24)
        Me.ListIGrp.TabIndex = 439
        Me.ListIGrp.Visible = False
        '
        'ListItem
        '
        Me.ListItem.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ListItem.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ListItem.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListItem.FormattingEnabled = True
        Me.ListItem.Items.AddRange(New Object() {"All Master", "Selected Master"})
        Me.ListItem.Location = New System.Drawing.Point(198, 643)
        Me.ListItem.Name = "ListItem"
        Me.ListItem.Size = New System.Drawing.Size(188, 24)
        Me.ListItem.TabIndex = 440
        Me.ListItem.Visible = False
        '
        'ListItemUnit
        '
        Me.ListItemUnit.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ListItemUnit.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ListItemUnit.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListItemUnit.FormattingEnabled = True
        Me.ListItemUnit.Items.AddRange(New Object() {"All Master", "Selected Master"})
        Me.ListItemUnit.Location = New System.Drawing.Point(198, 673)
        Me.ListItemUnit.Name = "ListItemUnit"
        Me.ListItemUnit.Size = New System.Drawing.Size(188, 24)
        Me.ListItemUnit.TabIndex = 441
        Me.ListItemUnit.Visible = False
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(392, 553)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(111, 25)
        Me.Button1.TabIndex = 442
        Me.Button1.Text = "Select Master"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'Button2
        '
        Me.Button2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.Location = New System.Drawing.Point(392, 583)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(111, 25)
        Me.Button2.TabIndex = 443
        Me.Button2.Text = "Select Master"
        Me.Button2.UseVisualStyleBackColor = True
        Me.Button2.Visible = False
        '
        'Button3
        '
        Me.Button3.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.Location = New System.Drawing.Point(392, 613)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(111, 25)
        Me.Button3.TabIndex = 444
        Me.Button3.Text = "Select Master"
        Me.Button3.UseVisualStyleBackColor = True
        Me.Button3.Visible = False
        '
        'Button4
        '
        Me.Button4.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button4.Location = New System.Drawing.Point(392, 643)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(111, 25)
        Me.Button4.TabIndex = 445
        Me.Button4.Text = "Select Master"
        Me.Button4.UseVisualStyleBackColor = True
        Me.Button4.Visible = False
        '
        'Button5
        '
        Me.Button5.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button5.Location = New System.Drawing.Point(392, 673)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(111, 25)
        Me.Button5.TabIndex = 446
        Me.Button5.Text = "Select Master"
        Me.Button5.UseVisualStyleBackColor = True
        Me.Button5.Visible = False
        '
        'TopPicture
        '
        Me.TopPicture.BackColor = System.Drawing.Color.SteelBlue
        Me.TopPicture.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TopPicture.Location = New System.Drawing.Point(0, 0)
        Me.TopPicture.Name = "TopPicture"
        Me.TopPicture.Size = New System.Drawing.Size(861, 27)
        Me.TopPicture.TabIndex = 423
        Me.TopPicture.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Location = New System.Drawing.Point(0, 33)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(857, 529)
        Me.PictureBox1.TabIndex = 422
        Me.PictureBox1.TabStop = False
        '
        'ListBox1
        '
        Me.ListBox1.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.ItemHeight = 14
        Me.ListBox1.Location = New System.Drawing.Point(902, 73)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(446, 172)
        Me.ListBox1.TabIndex = 447
        Me.ListBox1.Visible = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(29, 519)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(509, 22)
        Me.ProgressBar1.TabIndex = 448
        Me.ProgressBar1.Visible = False
        '
        'lblStatus
        '
        Me.lblStatus.BackColor = System.Drawing.Color.White
        Me.lblStatus.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.Location = New System.Drawing.Point(24, 491)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(539, 19)
        Me.lblStatus.TabIndex = 449
        Me.lblStatus.Text = "Export Masters"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblStatus.Visible = False
        '
        'Button6
        '
        Me.Button6.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button6.Location = New System.Drawing.Point(392, 703)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(111, 25)
        Me.Button6.TabIndex = 452
        Me.Button6.Text = "Select Master"
        Me.Button6.UseVisualStyleBackColor = True
        Me.Button6.Visible = False
        '
        'ListMCGroup
        '
        Me.ListMCGroup.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ListMCGroup.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ListMCGroup.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListMCGroup.FormattingEnabled = True
        Me.ListMCGroup.Items.AddRange(New Object() {"All Master", "Selected Master"})
        Me.ListMCGroup.Location = New System.Drawing.Point(198, 703)
        Me.ListMCGroup.Name = "ListMCGroup"
        Me.ListMCGroup.Size = New System.Drawing.Size(188, 24)
        Me.ListMCGroup.TabIndex = 451
        Me.ListMCGroup.Visible = False
        '
        'CheckBox6
        '
        Me.CheckBox6.AutoSize = True
        Me.CheckBox6.BackColor = System.Drawing.Color.White
        Me.CheckBox6.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox6.Location = New System.Drawing.Point(12, 557)
        Me.CheckBox6.Name = "CheckBox6"
        Me.CheckBox6.Size = New System.Drawing.Size(133, 20)
        Me.CheckBox6.TabIndex = 450
        Me.CheckBox6.Text = "Import M.C. Group"
        Me.CheckBox6.UseVisualStyleBackColor = False
        Me.CheckBox6.Visible = False
        '
        'Button7
        '
        Me.Button7.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button7.Location = New System.Drawing.Point(392, 733)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(111, 25)
        Me.Button7.TabIndex = 455
        Me.Button7.Text = "Select Master"
        Me.Button7.UseVisualStyleBackColor = True
        Me.Button7.Visible = False
        '
        'ListMC
        '
        Me.ListMC.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ListMC.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ListMC.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListMC.FormattingEnabled = True
        Me.ListMC.Items.AddRange(New Object() {"All Master", "Selected Master"})
        Me.ListMC.Location = New System.Drawing.Point(198, 733)
        Me.ListMC.Name = "ListMC"
        Me.ListMC.Size = New System.Drawing.Size(188, 24)
        Me.ListMC.TabIndex = 454
        Me.ListMC.Visible = False
        '
        'CheckBox7
        '
        Me.CheckBox7.AutoSize = True
        Me.CheckBox7.BackColor = System.Drawing.Color.White
        Me.CheckBox7.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox7.Location = New System.Drawing.Point(12, 587)
        Me.CheckBox7.Name = "CheckBox7"
        Me.CheckBox7.Size = New System.Drawing.Size(157, 20)
        Me.CheckBox7.TabIndex = 453
        Me.CheckBox7.Text = "Import Material Center"
        Me.CheckBox7.UseVisualStyleBackColor = False
        Me.CheckBox7.Visible = False
        '
        'Button8
        '
        Me.Button8.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button8.Location = New System.Drawing.Point(392, 763)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(111, 25)
        Me.Button8.TabIndex = 458
        Me.Button8.Text = "Select Master"
        Me.Button8.UseVisualStyleBackColor = True
        Me.Button8.Visible = False
        '
        'ListTaxCat
        '
        Me.ListTaxCat.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ListTaxCat.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ListTaxCat.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListTaxCat.FormattingEnabled = True
        Me.ListTaxCat.Items.AddRange(New Object() {"All Master", "Selected Master"})
        Me.ListTaxCat.Location = New System.Drawing.Point(198, 763)
        Me.ListTaxCat.Name = "ListTaxCat"
        Me.ListTaxCat.Size = New System.Drawing.Size(188, 24)
        Me.ListTaxCat.TabIndex = 457
        Me.ListTaxCat.Visible = False
        '
        'CheckBox8
        '
        Me.CheckBox8.AutoSize = True
        Me.CheckBox8.BackColor = System.Drawing.Color.White
        Me.CheckBox8.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox8.Location = New System.Drawing.Point(12, 617)
        Me.CheckBox8.Name = "CheckBox8"
        Me.CheckBox8.Size = New System.Drawing.Size(145, 20)
        Me.CheckBox8.TabIndex = 456
        Me.CheckBox8.Text = "Import Tax Category"
        Me.CheckBox8.UseVisualStyleBackColor = False
        Me.CheckBox8.Visible = False
        '
        'Button9
        '
        Me.Button9.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button9.Location = New System.Drawing.Point(392, 793)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(111, 25)
        Me.Button9.TabIndex = 461
        Me.Button9.Text = "Select Master"
        Me.Button9.UseVisualStyleBackColor = True
        Me.Button9.Visible = False
        '
        'ListST
        '
        Me.ListST.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ListST.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ListST.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListST.FormattingEnabled = True
        Me.ListST.Items.AddRange(New Object() {"All Master", "Selected Master"})
        Me.ListST.Location = New System.Drawing.Point(198, 793)
        Me.ListST.Name = "ListST"
        Me.ListST.Size = New System.Drawing.Size(188, 24)
        Me.ListST.TabIndex = 460
        Me.ListST.Visible = False
        '
        'CheckBox9
        '
        Me.CheckBox9.AutoSize = True
        Me.CheckBox9.BackColor = System.Drawing.Color.White
        Me.CheckBox9.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox9.Location = New System.Drawing.Point(12, 647)
        Me.CheckBox9.Name = "CheckBox9"
        Me.CheckBox9.Size = New System.Drawing.Size(126, 20)
        Me.CheckBox9.TabIndex = 459
        Me.CheckBox9.Text = "Import Sale Type"
        Me.CheckBox9.UseVisualStyleBackColor = False
        Me.CheckBox9.Visible = False
        '
        'Button10
        '
        Me.Button10.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button10.Location = New System.Drawing.Point(392, 823)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(111, 25)
        Me.Button10.TabIndex = 464
        Me.Button10.Text = "Select Master"
        Me.Button10.UseVisualStyleBackColor = True
        Me.Button10.Visible = False
        '
        'ListPT
        '
        Me.ListPT.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ListPT.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ListPT.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListPT.FormattingEnabled = True
        Me.ListPT.Items.AddRange(New Object() {"All Master", "Selected Master"})
        Me.ListPT.Location = New System.Drawing.Point(198, 823)
        Me.ListPT.Name = "ListPT"
        Me.ListPT.Size = New System.Drawing.Size(188, 24)
        Me.ListPT.TabIndex = 463
        Me.ListPT.Visible = False
        '
        'CheckBox10
        '
        Me.CheckBox10.AutoSize = True
        Me.CheckBox10.BackColor = System.Drawing.Color.White
        Me.CheckBox10.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox10.Location = New System.Drawing.Point(12, 677)
        Me.CheckBox10.Name = "CheckBox10"
        Me.CheckBox10.Size = New System.Drawing.Size(130, 20)
        Me.CheckBox10.TabIndex = 462
        Me.CheckBox10.Text = "Import Purc. Type"
        Me.CheckBox10.UseVisualStyleBackColor = False
        Me.CheckBox10.Visible = False
        '
        'CheckBoxModify
        '
        Me.CheckBoxModify.AutoSize = True
        Me.CheckBoxModify.BackColor = System.Drawing.Color.White
        Me.CheckBoxModify.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxModify.Location = New System.Drawing.Point(198, 782)
        Me.CheckBoxModify.Name = "CheckBoxModify"
        Me.CheckBoxModify.Size = New System.Drawing.Size(149, 20)
        Me.CheckBoxModify.TabIndex = 465
        Me.CheckBoxModify.Text = "Modify Master If Exist"
        Me.CheckBoxModify.UseVisualStyleBackColor = False
        Me.CheckBoxModify.Visible = False
        '
        'CheckBoxSelectAll
        '
        Me.CheckBoxSelectAll.AutoSize = True
        Me.CheckBoxSelectAll.BackColor = System.Drawing.Color.White
        Me.CheckBoxSelectAll.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxSelectAll.Location = New System.Drawing.Point(12, 782)
        Me.CheckBoxSelectAll.Name = "CheckBoxSelectAll"
        Me.CheckBoxSelectAll.Size = New System.Drawing.Size(123, 20)
        Me.CheckBoxSelectAll.TabIndex = 466
        Me.CheckBoxSelectAll.Text = "Select All Master"
        Me.CheckBoxSelectAll.UseVisualStyleBackColor = False
        Me.CheckBoxSelectAll.Visible = False
        '
        'lblCompName
        '
        Me.lblCompName.BackColor = System.Drawing.Color.SteelBlue
        Me.lblCompName.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCompName.ForeColor = System.Drawing.Color.White
        Me.lblCompName.Location = New System.Drawing.Point(6, 3)
        Me.lblCompName.Name = "lblCompName"
        Me.lblCompName.Size = New System.Drawing.Size(755, 19)
        Me.lblCompName.TabIndex = 467
        Me.lblCompName.Text = "Dollar Company :  Comp0003"
        Me.lblCompName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CheckBox11
        '
        Me.CheckBox11.AutoSize = True
        Me.CheckBox11.BackColor = System.Drawing.Color.White
        Me.CheckBox11.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox11.Location = New System.Drawing.Point(12, 703)
        Me.CheckBox11.Name = "CheckBox11"
        Me.CheckBox11.Size = New System.Drawing.Size(129, 20)
        Me.CheckBox11.TabIndex = 468
        Me.CheckBox11.Text = "Import Bill Sundry"
        Me.CheckBox11.UseVisualStyleBackColor = False
        Me.CheckBox11.Visible = False
        '
        'CheckBox12
        '
        Me.CheckBox12.AutoSize = True
        Me.CheckBox12.BackColor = System.Drawing.Color.White
        Me.CheckBox12.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox12.Location = New System.Drawing.Point(12, 729)
        Me.CheckBox12.Name = "CheckBox12"
        Me.CheckBox12.Size = New System.Drawing.Size(128, 20)
        Me.CheckBox12.TabIndex = 469
        Me.CheckBox12.Text = "Import Sales Man"
        Me.CheckBox12.UseVisualStyleBackColor = False
        '
        'CheckBox13
        '
        Me.CheckBox13.AutoSize = True
        Me.CheckBox13.BackColor = System.Drawing.Color.White
        Me.CheckBox13.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox13.Location = New System.Drawing.Point(12, 755)
        Me.CheckBox13.Name = "CheckBox13"
        Me.CheckBox13.Size = New System.Drawing.Size(150, 20)
        Me.CheckBox13.TabIndex = 470
        Me.CheckBox13.Text = "Import Bill of Material"
        Me.CheckBox13.UseVisualStyleBackColor = False
        Me.CheckBox13.Visible = False
        '
        'CheckBoxNew
        '
        Me.CheckBoxNew.AutoSize = True
        Me.CheckBoxNew.BackColor = System.Drawing.Color.White
        Me.CheckBoxNew.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxNew.Location = New System.Drawing.Point(198, 756)
        Me.CheckBoxNew.Name = "CheckBoxNew"
        Me.CheckBoxNew.Size = New System.Drawing.Size(166, 20)
        Me.CheckBoxNew.TabIndex = 471
        Me.CheckBoxNew.Text = "Import New Master Only"
        Me.CheckBoxNew.UseVisualStyleBackColor = False
        Me.CheckBoxNew.Visible = False
        '
        'CmdMismatch
        '
        Me.CmdMismatch.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdMismatch.Location = New System.Drawing.Point(29, 547)
        Me.CmdMismatch.Name = "CmdMismatch"
        Me.CmdMismatch.Size = New System.Drawing.Size(135, 29)
        Me.CmdMismatch.TabIndex = 472
        Me.CmdMismatch.Tag = "0"
        Me.CmdMismatch.Text = "Mismatch Records"
        Me.CmdMismatch.UseVisualStyleBackColor = True
        Me.CmdMismatch.Visible = False
        '
        'SkipACAlias
        '
        Me.SkipACAlias.AutoSize = True
        Me.SkipACAlias.BackColor = System.Drawing.Color.White
        Me.SkipACAlias.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SkipACAlias.Location = New System.Drawing.Point(296, 19)
        Me.SkipACAlias.Name = "SkipACAlias"
        Me.SkipACAlias.Size = New System.Drawing.Size(131, 20)
        Me.SkipACAlias.TabIndex = 473
        Me.SkipACAlias.Text = "Skip Account Alias"
        Me.SkipACAlias.UseVisualStyleBackColor = False
        '
        'SkipItemAlias
        '
        Me.SkipItemAlias.AutoSize = True
        Me.SkipItemAlias.BackColor = System.Drawing.Color.White
        Me.SkipItemAlias.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SkipItemAlias.Location = New System.Drawing.Point(296, 45)
        Me.SkipItemAlias.Name = "SkipItemAlias"
        Me.SkipItemAlias.Size = New System.Drawing.Size(112, 20)
        Me.SkipItemAlias.TabIndex = 474
        Me.SkipItemAlias.Text = "Skip Item Alias"
        Me.SkipItemAlias.UseVisualStyleBackColor = False
        '
        'txtDataDirectory
        '
        Me.txtDataDirectory.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDataDirectory.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDataDirectory.Location = New System.Drawing.Point(10, 90)
        Me.txtDataDirectory.Name = "txtDataDirectory"
        Me.txtDataDirectory.Size = New System.Drawing.Size(575, 23)
        Me.txtDataDirectory.TabIndex = 475
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 68)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(272, 19)
        Me.Label2.TabIndex = 476
        Me.Label2.Text = "Select Folder To Export Master From Dollar"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'MasterBrows
        '
        Me.MasterBrows.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MasterBrows.Location = New System.Drawing.Point(594, 88)
        Me.MasterBrows.Name = "MasterBrows"
        Me.MasterBrows.Size = New System.Drawing.Size(40, 24)
        Me.MasterBrows.TabIndex = 477
        Me.MasterBrows.Text = "----"
        Me.MasterBrows.UseVisualStyleBackColor = True
        '
        'SkipItemOPBal
        '
        Me.SkipItemOPBal.AutoSize = True
        Me.SkipItemOPBal.BackColor = System.Drawing.Color.White
        Me.SkipItemOPBal.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SkipItemOPBal.Location = New System.Drawing.Point(448, 45)
        Me.SkipItemOPBal.Name = "SkipItemOPBal"
        Me.SkipItemOPBal.Size = New System.Drawing.Size(186, 20)
        Me.SkipItemOPBal.TabIndex = 479
        Me.SkipItemOPBal.Text = "Skip Item Opening Balances"
        Me.SkipItemOPBal.UseVisualStyleBackColor = False
        '
        'SkipACOPBal
        '
        Me.SkipACOPBal.AutoSize = True
        Me.SkipACOPBal.BackColor = System.Drawing.Color.White
        Me.SkipACOPBal.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SkipACOPBal.Location = New System.Drawing.Point(448, 19)
        Me.SkipACOPBal.Name = "SkipACOPBal"
        Me.SkipACOPBal.Size = New System.Drawing.Size(205, 20)
        Me.SkipACOPBal.TabIndex = 478
        Me.SkipACOPBal.Text = "Skip Account Opening Balances"
        Me.SkipACOPBal.UseVisualStyleBackColor = False
        '
        'AccVouBrows
        '
        Me.AccVouBrows.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AccVouBrows.Location = New System.Drawing.Point(594, 117)
        Me.AccVouBrows.Name = "AccVouBrows"
        Me.AccVouBrows.Size = New System.Drawing.Size(41, 23)
        Me.AccVouBrows.TabIndex = 482
        Me.AccVouBrows.Text = "----"
        Me.AccVouBrows.UseVisualStyleBackColor = True
        '
        'txtDataACCVCH
        '
        Me.txtDataACCVCH.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDataACCVCH.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDataACCVCH.Location = New System.Drawing.Point(7, 117)
        Me.txtDataACCVCH.Name = "txtDataACCVCH"
        Me.txtDataACCVCH.Size = New System.Drawing.Size(581, 23)
        Me.txtDataACCVCH.TabIndex = 480
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.White
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(9, 97)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(272, 19)
        Me.Label12.TabIndex = 481
        Me.Label12.Text = "Select Folder To Export Master From Dollar"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'VPayment
        '
        Me.VPayment.AutoSize = True
        Me.VPayment.BackColor = System.Drawing.Color.White
        Me.VPayment.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VPayment.Location = New System.Drawing.Point(10, 19)
        Me.VPayment.Name = "VPayment"
        Me.VPayment.Size = New System.Drawing.Size(76, 20)
        Me.VPayment.TabIndex = 483
        Me.VPayment.Text = "Payment"
        Me.VPayment.UseVisualStyleBackColor = False
        '
        'CmdSaveAccVoucher
        '
        Me.CmdSaveAccVoucher.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdSaveAccVoucher.Location = New System.Drawing.Point(644, 115)
        Me.CmdSaveAccVoucher.Name = "CmdSaveAccVoucher"
        Me.CmdSaveAccVoucher.Size = New System.Drawing.Size(167, 22)
        Me.CmdSaveAccVoucher.TabIndex = 484
        Me.CmdSaveAccVoucher.Text = "Export  Acc Voucher"
        Me.CmdSaveAccVoucher.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.Color.White
        Me.GroupBox3.Controls.Add(Me.CmdSave)
        Me.GroupBox3.Controls.Add(Me.SkipItemOPBal)
        Me.GroupBox3.Controls.Add(Me.SkipACOPBal)
        Me.GroupBox3.Controls.Add(Me.SkipItemAlias)
        Me.GroupBox3.Controls.Add(Me.SkipACAlias)
        Me.GroupBox3.Controls.Add(Me.MasterBrows)
        Me.GroupBox3.Controls.Add(Me.txtDataDirectory)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.CheckBox3)
        Me.GroupBox3.Controls.Add(Me.CheckBox4)
        Me.GroupBox3.Controls.Add(Me.CheckBox1)
        Me.GroupBox3.Controls.Add(Me.CheckBox2)
        Me.GroupBox3.Controls.Add(Me.CmdSelectFeature)
        Me.GroupBox3.Controls.Add(Me.ShapeContainer3)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 52)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(833, 125)
        Me.GroupBox3.TabIndex = 504
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Select Data for Export Masters"
        '
        'CmdSelectFeature
        '
        Me.CmdSelectFeature.AutoSize = True
        Me.CmdSelectFeature.BackColor = System.Drawing.Color.White
        Me.CmdSelectFeature.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdSelectFeature.Location = New System.Drawing.Point(6, 260)
        Me.CmdSelectFeature.Name = "CmdSelectFeature"
        Me.CmdSelectFeature.Size = New System.Drawing.Size(168, 20)
        Me.CmdSelectFeature.TabIndex = 19
        Me.CmdSelectFeature.Text = "Select Featured Voucher"
        Me.CmdSelectFeature.UseVisualStyleBackColor = False
        '
        'ShapeContainer3
        '
        Me.ShapeContainer3.Location = New System.Drawing.Point(3, 16)
        Me.ShapeContainer3.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer3.Name = "ShapeContainer3"
        Me.ShapeContainer3.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape3})
        Me.ShapeContainer3.Size = New System.Drawing.Size(827, 106)
        Me.ShapeContainer3.TabIndex = 502
        Me.ShapeContainer3.TabStop = False
        '
        'LineShape3
        '
        Me.LineShape3.Name = "LineShape2"
        Me.LineShape3.X1 = 7
        Me.LineShape3.X2 = 240
        Me.LineShape3.Y1 = 240
        Me.LineShape3.Y2 = 240
        '
        'GroupBox4
        '
        Me.GroupBox4.BackColor = System.Drawing.Color.White
        Me.GroupBox4.Controls.Add(Me.Label15)
        Me.GroupBox4.Controls.Add(Me.txtEndDate)
        Me.GroupBox4.Controls.Add(Me.Label13)
        Me.GroupBox4.Controls.Add(Me.txtStartDate)
        Me.GroupBox4.Controls.Add(Me.CheckPurchaseAccRtn)
        Me.GroupBox4.Controls.Add(Me.CheckSaleAccRtn)
        Me.GroupBox4.Controls.Add(Me.CheckPurcAcc)
        Me.GroupBox4.Controls.Add(Me.CheckSaleAcc)
        Me.GroupBox4.Controls.Add(Me.VACrNote)
        Me.GroupBox4.Controls.Add(Me.VADrNote)
        Me.GroupBox4.Controls.Add(Me.VContra)
        Me.GroupBox4.Controls.Add(Me.VJournal)
        Me.GroupBox4.Controls.Add(Me.VReceipt)
        Me.GroupBox4.Controls.Add(Me.CmdSaveAccVoucher)
        Me.GroupBox4.Controls.Add(Me.AccVouBrows)
        Me.GroupBox4.Controls.Add(Me.txtDataACCVCH)
        Me.GroupBox4.Controls.Add(Me.Label12)
        Me.GroupBox4.Controls.Add(Me.VPayment)
        Me.GroupBox4.Controls.Add(Me.CheckBox22)
        Me.GroupBox4.Controls.Add(Me.ShapeContainer1)
        Me.GroupBox4.Location = New System.Drawing.Point(12, 187)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(827, 143)
        Me.GroupBox4.TabIndex = 505
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Select Data For Export Accounting Voucher"
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.White
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(243, 73)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(83, 19)
        Me.Label15.TabIndex = 515
        Me.Label15.Text = "Ending Date"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtEndDate
        '
        Me.txtEndDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEndDate.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEndDate.Location = New System.Drawing.Point(332, 71)
        Me.txtEndDate.Name = "txtEndDate"
        Me.txtEndDate.Size = New System.Drawing.Size(135, 23)
        Me.txtEndDate.TabIndex = 514
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.White
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(9, 73)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(83, 19)
        Me.Label13.TabIndex = 513
        Me.Label13.Text = "Starting Date"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtStartDate
        '
        Me.txtStartDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtStartDate.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStartDate.Location = New System.Drawing.Point(102, 71)
        Me.txtStartDate.Name = "txtStartDate"
        Me.txtStartDate.Size = New System.Drawing.Size(135, 23)
        Me.txtStartDate.TabIndex = 512
        '
        'CheckPurchaseAccRtn
        '
        Me.CheckPurchaseAccRtn.AutoSize = True
        Me.CheckPurchaseAccRtn.BackColor = System.Drawing.Color.White
        Me.CheckPurchaseAccRtn.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckPurchaseAccRtn.Location = New System.Drawing.Point(297, 45)
        Me.CheckPurchaseAccRtn.Name = "CheckPurchaseAccRtn"
        Me.CheckPurchaseAccRtn.Size = New System.Drawing.Size(121, 20)
        Me.CheckPurchaseAccRtn.TabIndex = 511
        Me.CheckPurchaseAccRtn.Text = "Purchase Return"
        Me.CheckPurchaseAccRtn.UseVisualStyleBackColor = False
        '
        'CheckSaleAccRtn
        '
        Me.CheckSaleAccRtn.AutoSize = True
        Me.CheckSaleAccRtn.BackColor = System.Drawing.Color.White
        Me.CheckSaleAccRtn.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckSaleAccRtn.Location = New System.Drawing.Point(194, 45)
        Me.CheckSaleAccRtn.Name = "CheckSaleAccRtn"
        Me.CheckSaleAccRtn.Size = New System.Drawing.Size(94, 20)
        Me.CheckSaleAccRtn.TabIndex = 510
        Me.CheckSaleAccRtn.Text = "Sale Return"
        Me.CheckSaleAccRtn.UseVisualStyleBackColor = False
        '
        'CheckPurcAcc
        '
        Me.CheckPurcAcc.AutoSize = True
        Me.CheckPurcAcc.BackColor = System.Drawing.Color.White
        Me.CheckPurcAcc.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckPurcAcc.Location = New System.Drawing.Point(102, 45)
        Me.CheckPurcAcc.Name = "CheckPurcAcc"
        Me.CheckPurcAcc.Size = New System.Drawing.Size(79, 20)
        Me.CheckPurcAcc.TabIndex = 509
        Me.CheckPurcAcc.Text = "Purchase"
        Me.CheckPurcAcc.UseVisualStyleBackColor = False
        '
        'CheckSaleAcc
        '
        Me.CheckSaleAcc.AutoSize = True
        Me.CheckSaleAcc.BackColor = System.Drawing.Color.White
        Me.CheckSaleAcc.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckSaleAcc.Location = New System.Drawing.Point(10, 45)
        Me.CheckSaleAcc.Name = "CheckSaleAcc"
        Me.CheckSaleAcc.Size = New System.Drawing.Size(56, 20)
        Me.CheckSaleAcc.TabIndex = 508
        Me.CheckSaleAcc.Text = "Sale "
        Me.CheckSaleAcc.UseVisualStyleBackColor = False
        '
        'VACrNote
        '
        Me.VACrNote.AutoSize = True
        Me.VACrNote.BackColor = System.Drawing.Color.White
        Me.VACrNote.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VACrNote.Location = New System.Drawing.Point(519, 19)
        Me.VACrNote.Name = "VACrNote"
        Me.VACrNote.Size = New System.Drawing.Size(91, 20)
        Me.VACrNote.TabIndex = 507
        Me.VACrNote.Text = "Credit Note"
        Me.VACrNote.UseVisualStyleBackColor = False
        '
        'VADrNote
        '
        Me.VADrNote.AutoSize = True
        Me.VADrNote.BackColor = System.Drawing.Color.White
        Me.VADrNote.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VADrNote.Location = New System.Drawing.Point(409, 19)
        Me.VADrNote.Name = "VADrNote"
        Me.VADrNote.Size = New System.Drawing.Size(86, 20)
        Me.VADrNote.TabIndex = 506
        Me.VADrNote.Text = "Debit Note"
        Me.VADrNote.UseVisualStyleBackColor = False
        '
        'VContra
        '
        Me.VContra.AutoSize = True
        Me.VContra.BackColor = System.Drawing.Color.White
        Me.VContra.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VContra.Location = New System.Drawing.Point(297, 19)
        Me.VContra.Name = "VContra"
        Me.VContra.Size = New System.Drawing.Size(65, 20)
        Me.VContra.TabIndex = 505
        Me.VContra.Text = "Contra"
        Me.VContra.UseVisualStyleBackColor = False
        '
        'VJournal
        '
        Me.VJournal.AutoSize = True
        Me.VJournal.BackColor = System.Drawing.Color.White
        Me.VJournal.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VJournal.Location = New System.Drawing.Point(194, 19)
        Me.VJournal.Name = "VJournal"
        Me.VJournal.Size = New System.Drawing.Size(68, 20)
        Me.VJournal.TabIndex = 504
        Me.VJournal.Text = "Journal"
        Me.VJournal.UseVisualStyleBackColor = False
        '
        'VReceipt
        '
        Me.VReceipt.AutoSize = True
        Me.VReceipt.BackColor = System.Drawing.Color.White
        Me.VReceipt.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VReceipt.Location = New System.Drawing.Point(102, 19)
        Me.VReceipt.Name = "VReceipt"
        Me.VReceipt.Size = New System.Drawing.Size(69, 20)
        Me.VReceipt.TabIndex = 503
        Me.VReceipt.Text = "Receipt"
        Me.VReceipt.UseVisualStyleBackColor = False
        '
        'CheckBox22
        '
        Me.CheckBox22.AutoSize = True
        Me.CheckBox22.BackColor = System.Drawing.Color.White
        Me.CheckBox22.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox22.Location = New System.Drawing.Point(6, 260)
        Me.CheckBox22.Name = "CheckBox22"
        Me.CheckBox22.Size = New System.Drawing.Size(168, 20)
        Me.CheckBox22.TabIndex = 19
        Me.CheckBox22.Text = "Select Featured Voucher"
        Me.CheckBox22.UseVisualStyleBackColor = False
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(3, 16)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1})
        Me.ShapeContainer1.Size = New System.Drawing.Size(821, 124)
        Me.ShapeContainer1.TabIndex = 502
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape1
        '
        Me.LineShape1.Name = "LineShape2"
        Me.LineShape1.X1 = 7
        Me.LineShape1.X2 = 240
        Me.LineShape1.Y1 = 240
        Me.LineShape1.Y2 = 240
        '
        'CheckBox25
        '
        Me.CheckBox25.AutoSize = True
        Me.CheckBox25.BackColor = System.Drawing.Color.White
        Me.CheckBox25.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox25.Location = New System.Drawing.Point(6, 260)
        Me.CheckBox25.Name = "CheckBox25"
        Me.CheckBox25.Size = New System.Drawing.Size(168, 20)
        Me.CheckBox25.TabIndex = 19
        Me.CheckBox25.Text = "Select Featured Voucher"
        Me.CheckBox25.UseVisualStyleBackColor = False
        '
        'Label18
        '
        Me.Label18.BackColor = System.Drawing.Color.White
        Me.Label18.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(9, 97)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(272, 19)
        Me.Label18.TabIndex = 481
        Me.Label18.Text = "Select Folder To Export Master From Dollar"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDataInvVCH
        '
        Me.txtDataInvVCH.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDataInvVCH.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDataInvVCH.Location = New System.Drawing.Point(7, 117)
        Me.txtDataInvVCH.Name = "txtDataInvVCH"
        Me.txtDataInvVCH.Size = New System.Drawing.Size(581, 23)
        Me.txtDataInvVCH.TabIndex = 480
        '
        'InvVouBrows
        '
        Me.InvVouBrows.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InvVouBrows.Location = New System.Drawing.Point(594, 117)
        Me.InvVouBrows.Name = "InvVouBrows"
        Me.InvVouBrows.Size = New System.Drawing.Size(39, 23)
        Me.InvVouBrows.TabIndex = 482
        Me.InvVouBrows.Text = "----"
        Me.InvVouBrows.UseVisualStyleBackColor = True
        '
        'CmdSaveInvVoucher
        '
        Me.CmdSaveInvVoucher.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdSaveInvVoucher.Location = New System.Drawing.Point(639, 115)
        Me.CmdSaveInvVoucher.Name = "CmdSaveInvVoucher"
        Me.CmdSaveInvVoucher.Size = New System.Drawing.Size(168, 22)
        Me.CmdSaveInvVoucher.TabIndex = 484
        Me.CmdSaveInvVoucher.Text = "Export Inv Voucher"
        Me.CmdSaveInvVoucher.UseVisualStyleBackColor = True
        '
        'CheckSaleInv
        '
        Me.CheckSaleInv.AutoSize = True
        Me.CheckSaleInv.BackColor = System.Drawing.Color.White
        Me.CheckSaleInv.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckSaleInv.Location = New System.Drawing.Point(10, 22)
        Me.CheckSaleInv.Name = "CheckSaleInv"
        Me.CheckSaleInv.Size = New System.Drawing.Size(56, 20)
        Me.CheckSaleInv.TabIndex = 508
        Me.CheckSaleInv.Text = "Sale "
        Me.CheckSaleInv.UseVisualStyleBackColor = False
        '
        'CheckPurcInv
        '
        Me.CheckPurcInv.AutoSize = True
        Me.CheckPurcInv.BackColor = System.Drawing.Color.White
        Me.CheckPurcInv.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckPurcInv.Location = New System.Drawing.Point(92, 25)
        Me.CheckPurcInv.Name = "CheckPurcInv"
        Me.CheckPurcInv.Size = New System.Drawing.Size(79, 20)
        Me.CheckPurcInv.TabIndex = 509
        Me.CheckPurcInv.Text = "Purchase"
        Me.CheckPurcInv.UseVisualStyleBackColor = False
        '
        'CheckSaleRtnInv
        '
        Me.CheckSaleRtnInv.AutoSize = True
        Me.CheckSaleRtnInv.BackColor = System.Drawing.Color.White
        Me.CheckSaleRtnInv.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckSaleRtnInv.Location = New System.Drawing.Point(194, 27)
        Me.CheckSaleRtnInv.Name = "CheckSaleRtnInv"
        Me.CheckSaleRtnInv.Size = New System.Drawing.Size(94, 20)
        Me.CheckSaleRtnInv.TabIndex = 510
        Me.CheckSaleRtnInv.Text = "Sale Return"
        Me.CheckSaleRtnInv.UseVisualStyleBackColor = False
        '
        'CheckPurcRtnInv
        '
        Me.CheckPurcRtnInv.AutoSize = True
        Me.CheckPurcRtnInv.BackColor = System.Drawing.Color.White
        Me.CheckPurcRtnInv.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckPurcRtnInv.Location = New System.Drawing.Point(297, 27)
        Me.CheckPurcRtnInv.Name = "CheckPurcRtnInv"
        Me.CheckPurcRtnInv.Size = New System.Drawing.Size(121, 20)
        Me.CheckPurcRtnInv.TabIndex = 511
        Me.CheckPurcRtnInv.Text = "Purchase Return"
        Me.CheckPurcRtnInv.UseVisualStyleBackColor = False
        '
        'txtStartDateInv
        '
        Me.txtStartDateInv.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtStartDateInv.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStartDateInv.Location = New System.Drawing.Point(102, 71)
        Me.txtStartDateInv.Name = "txtStartDateInv"
        Me.txtStartDateInv.Size = New System.Drawing.Size(135, 23)
        Me.txtStartDateInv.TabIndex = 512
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.Color.White
        Me.Label17.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(9, 72)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(83, 19)
        Me.Label17.TabIndex = 513
        Me.Label17.Text = "Starting Date"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtEndDateInv
        '
        Me.txtEndDateInv.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEndDateInv.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEndDateInv.Location = New System.Drawing.Point(332, 71)
        Me.txtEndDateInv.Name = "txtEndDateInv"
        Me.txtEndDateInv.Size = New System.Drawing.Size(135, 23)
        Me.txtEndDateInv.TabIndex = 514
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.White
        Me.Label16.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(243, 73)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(83, 19)
        Me.Label16.TabIndex = 515
        Me.Label16.Text = "Ending Date"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox5
        '
        Me.GroupBox5.BackColor = System.Drawing.Color.White
        Me.GroupBox5.Controls.Add(Me.VatEnable)
        Me.GroupBox5.Controls.Add(Me.SkipDiscount)
        Me.GroupBox5.Controls.Add(Me.Label16)
        Me.GroupBox5.Controls.Add(Me.txtEndDateInv)
        Me.GroupBox5.Controls.Add(Me.Label17)
        Me.GroupBox5.Controls.Add(Me.txtStartDateInv)
        Me.GroupBox5.Controls.Add(Me.CheckPurcRtnInv)
        Me.GroupBox5.Controls.Add(Me.CheckSaleRtnInv)
        Me.GroupBox5.Controls.Add(Me.CheckPurcInv)
        Me.GroupBox5.Controls.Add(Me.CheckSaleInv)
        Me.GroupBox5.Controls.Add(Me.CmdSaveInvVoucher)
        Me.GroupBox5.Controls.Add(Me.InvVouBrows)
        Me.GroupBox5.Controls.Add(Me.txtDataInvVCH)
        Me.GroupBox5.Controls.Add(Me.Label18)
        Me.GroupBox5.Controls.Add(Me.CheckBox25)
        Me.GroupBox5.Controls.Add(Me.ShapeContainer2)
        Me.GroupBox5.Location = New System.Drawing.Point(17, 343)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(827, 143)
        Me.GroupBox5.TabIndex = 506
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Select Data For Export Inventory Voucher"
        '
        'VatEnable
        '
        Me.VatEnable.AutoSize = True
        Me.VatEnable.BackColor = System.Drawing.Color.White
        Me.VatEnable.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VatEnable.Location = New System.Drawing.Point(691, 71)
        Me.VatEnable.Name = "VatEnable"
        Me.VatEnable.Size = New System.Drawing.Size(84, 20)
        Me.VatEnable.TabIndex = 517
        Me.VatEnable.Text = "VatEnable"
        Me.VatEnable.UseVisualStyleBackColor = False
        '
        'SkipDiscount
        '
        Me.SkipDiscount.AutoSize = True
        Me.SkipDiscount.BackColor = System.Drawing.Color.White
        Me.SkipDiscount.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SkipDiscount.Location = New System.Drawing.Point(473, 71)
        Me.SkipDiscount.Name = "SkipDiscount"
        Me.SkipDiscount.Size = New System.Drawing.Size(216, 20)
        Me.SkipDiscount.TabIndex = 516
        Me.SkipDiscount.Text = "Before CGST,IGST  Skip Discount"
        Me.SkipDiscount.UseVisualStyleBackColor = False
        '
        'ShapeContainer2
        '
        Me.ShapeContainer2.Location = New System.Drawing.Point(3, 16)
        Me.ShapeContainer2.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape2})
        Me.ShapeContainer2.Size = New System.Drawing.Size(821, 124)
        Me.ShapeContainer2.TabIndex = 502
        Me.ShapeContainer2.TabStop = False
        '
        'LineShape2
        '
        Me.LineShape2.Name = "LineShape2"
        Me.LineShape2.X1 = 7
        Me.LineShape2.X2 = 240
        Me.LineShape2.Y1 = 240
        Me.LineShape2.Y2 = 240
        '
        'FrmImportMasters
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(910, 646)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.CmdMismatch)
        Me.Controls.Add(Me.CheckBoxNew)
        Me.Controls.Add(Me.CheckBox13)
        Me.Controls.Add(Me.CheckBox12)
        Me.Controls.Add(Me.CheckBox11)
        Me.Controls.Add(Me.lblCompName)
        Me.Controls.Add(Me.CheckBoxSelectAll)
        Me.Controls.Add(Me.CheckBoxModify)
        Me.Controls.Add(Me.Button10)
        Me.Controls.Add(Me.ListPT)
        Me.Controls.Add(Me.CheckBox10)
        Me.Controls.Add(Me.Button9)
        Me.Controls.Add(Me.ListST)
        Me.Controls.Add(Me.CheckBox9)
        Me.Controls.Add(Me.Button8)
        Me.Controls.Add(Me.ListTaxCat)
        Me.Controls.Add(Me.CheckBox8)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.ListMC)
        Me.Controls.Add(Me.CheckBox7)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.ListMCGroup)
        Me.Controls.Add(Me.CheckBox6)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.ListItemUnit)
        Me.Controls.Add(Me.ListItem)
        Me.Controls.Add(Me.ListIGrp)
        Me.Controls.Add(Me.ListACC)
        Me.Controls.Add(Me.ListAGrp)
        Me.Controls.Add(Me.CheckBox5)
        Me.Controls.Add(Me.CmdQuit)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.TopPicture)
        Me.Controls.Add(Me.PictureBox1)
        Me.KeyPreview = True
        Me.Name = "FrmImportMasters"
        Me.ShowInTaskbar = False
        Me.Text = "Import Masters"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.TopPicture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
