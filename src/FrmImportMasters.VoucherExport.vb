' Exports voucher data into a DayBook.xml file in a folder the user picks, and fills in the folder
' text boxes that those exports read. The account and inventory export handlers follow the same
' sequence. They activate C_MC, load the account and inventory configurations, and stop if
' CheckConfig reports more than one mismatch. They then set the shared import flags, reset the log
' array, write the XML, compact the database, show the log, and close both connections. The
' inventory export builds its file in a fixed order: XML_Inv_Start opens the file under the shared
' fileNumber2, then each ticked section writer runs, then XML_Inv_End.
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports Microsoft.Win32


Partial Public Class FrmImportMasters
    Inherits System.Windows.Forms.Form

    Private Sub SkipACAlias_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SkipACAlias.CheckedChanged

    End Sub

    ''' <summary>
    ''' The trailing backslash lets later code append "DayBook.xml" or other file names straight
    ''' onto the text box value.
    ''' </summary>
    Private Sub MasterBrows_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MasterBrows.Click
        On Error Resume Next

        If FolderBrowserDialog2.ShowDialog(Me) <> DialogResult.OK Then Exit Sub

        If Len(FolderBrowserDialog2.SelectedPath) > 0 Then
            txtDataDirectory.Text = FolderBrowserDialog2.SelectedPath & "\"
        End If
    End Sub

    ''' <summary>
    ''' Exports account vouchers. The ten checkboxes only decide whether the export runs at all,
    ''' because XML_AccVoucher receives just the path and not which voucher types are ticked.
    ''' </summary>
    Private Sub CmdSaveAccVoucher_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSaveAccVoucher.Click
        On Error Resume Next

        If VPayment.Checked = False And CheckSaleAcc.Checked = False And CheckPurcAcc.Checked = False And _
            VReceipt.Checked = False And VJournal.Checked = False And VContra.Checked = False _
            And VADrNote.Checked = False And VACrNote.Checked = False And CheckSaleAccRtn.Checked = False And CheckPurchaseAccRtn.Checked = False Then
            MsgBox("Please Select Any Master To Import !", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "")
        Else

            ' If no earlier log exists, Kill raises an error, which On Error Resume Next swallows,
            ' so the run carries on.
            Kill(My.Application.Info.DirectoryPath + "\MasterSavingLog.txt")

            M_Quit = False
            M_DirectQuit = False


            ' CmdSave stays disabled for the whole run and is re-enabled only on the
            ' activation-failure path below.
            CmdSave.Enabled = False
            lblStatus.Visible = True
            lblStatus.Text = "Please Wait While Checking Masters"


            ' DoEvents lets the status label repaint before the blocking activation and export
            ' work starts.
            System.Windows.Forms.Application.DoEvents()

            Dim SW As StreamWriter

            Dim ModelName As String

            Dim RecSet As New ADODB.Recordset

            C_MC = New DEN21.MasterConfig


            ' A DbType of 1 selects Acc_Model and any other value selects SQL_Model; the name is
            ' passed to ActivateAddOn.
            If Dollar_Comp_Dets.DbType = 1 Then
                ModelName = "Acc_Model"
            Else
                ModelName = "SQL_Model"
            End If


            ' g_Provider is taken from Busy_Comp_Dets, unlike the model name, which comes from
            ' Dollar_Comp_Dets.
            g_Provider = Busy_Comp_Dets.DbType

            InValMSG = C_MC.ActivateAddOn(DollarConn_ConnectionString, DollarDBConn_ConnectionString, ModelName)


            ' Only the exact string "Sucess" counts as success; any other text is shown as the
            ' error and the handler returns with the button and label restored.
            If InValMSG <> "Sucess" Then
                CmdSave.Enabled = True
                lblStatus.Visible = False
                MsgBox(InValMSG, MsgBoxStyle.Critical, "Can't Open Dollar Company")
                Return
            End If

            Dim ConfigInfo As New DEN21.ConfigurationInfo

            UdtActConfig = ConfigInfo.LoadConfigAccount
            UdtInvConfig = ConfigInfo.LoadConfigInventory


            Dim useMOdel As Boolean = True
            ' The mismatch check below is skipped only when DierectTranssfer is set and the C
            ' drive serial number, read late-bound and written in hex, equals this fixed value.
            If DierectTranssfer = True And Hex(CreateObject("scripting.filesystemobject").GetDrive("c").SerialNumber) = "E28F0A05" Then
                useMOdel = False
            End If

            ' The count is reset so it reflects only this CheckConfig call; a count of 0 or 1
            ' continues, and 2 or more opens the mismatch dialog and disposes this form.
            C_MC.UDT_COunt = 0
            C_MC.CheckConfig(System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\Comfig XML\BusyConfig.xml")

            If C_MC.UDT_COunt > 1 And useMOdel = True Then
                FrmConfigNotMatch.P_UDTCount = C_MC.UDT_COunt
                FrmConfigNotMatch.Udt_Mismatch = C_MC.UDT_MismatchConfig
                FrmConfigNotMatch.ShowDialog()
                Me.Dispose()
                Exit Sub
            End If

            ProgressBar1.Visible = True
            Application.DoEvents()


            ModifyExistingMaster = CheckBoxModify.Checked


            ' ImportNewMasterOnly is always the opposite of ModifyExistingMaster.
            If ModifyExistingMaster = True Then ImportNewMasterOnly = False Else ImportNewMasterOnly = True

            ' The array holds indices 0 to 9999, and UDT_Row starts at 1, so the display loop
            ' below never shows index 0.
            ReDim UDT_LogArray(9999)
            UDT_Row = 1

            ' Opening balances are imported when both companies share a financial year start, or
            ' when the Dollar start date is more than 10000 days (about 27.4 years) before now.
            If Dollar_Comp_Dets.FinYrStartDate = Busy_Comp_Dets.FinYrStartDate Then
                ImportMasterOpening = True
            Else
                ImportMasterOpening = False
            End If

            If DateDiff("d", Dollar_Comp_Dets.FinYrStartDate, Now) > 10000 Then
                ImportMasterOpening = True
            End If

            ListBox1.Items.Clear()
            SaveLog("Master", "Name", "Status")
            SaveStrInArray("--------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------")
            SaveMasterLogFile("Start Import Masters")

            Dim f_Path As String
            Dim F_PathT As String

            ' Both variables hold the same path; one is used for writing and the other for the
            ' existence check.
            f_Path = txtDataACCVCH.Text & "DayBook.xml"

            F_PathT = txtDataACCVCH.Text & "DayBook.xml"


            ' The old file is deleted so the export starts empty; a missing file's error is
            ' ignored.
            Kill(F_PathT)       ' Kill Old file

            XML_AccVoucher(F_PathT)


            ' The file normally exists after the export, so it is opened for append and closed
            ' without writing; only when no file was produced is one created holding a blank line.
            If System.IO.File.Exists(f_Path) <> True Then
                SW = System.IO.File.CreateText(f_Path)
                SW.WriteLine("")
            Else
                SW = System.IO.File.AppendText(f_Path)
            End If

            SW.Close()
            CompactDataBase(C_MC)

            SaveStrInArray("--------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------")
            Dim j As Long

            ' The list box shows rows 1 through UDT_Row inclusive.
            For j = 1 To UDT_Row
                ListBox1.Items.Add(UDT_LogArray(j))
            Next

            ' Connections are closed and the add-on deactivated before Dispose;
            ' FrmErrorList.P_Type is set to 1 for whatever reads it next.
            BusyConn.Close()
            DollarConn.Close()
            C_MC.DeActivateAddOn()
            FrmErrorList.P_Type = 1
            Dispose()
        End If
    End Sub

    Private Sub txtDataDirectory_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDataDirectory.TextChanged

    End Sub

    Private Sub SkipItemAlias_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SkipItemAlias.CheckedChanged

    End Sub

    ''' <summary>
    ''' Works like MasterBrows but fills the account voucher folder used by CmdSaveAccVoucher_Click.
    ''' </summary>
    Private Sub AccVouBrows_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AccVouBrows.Click
        On Error Resume Next

        If FolderBrowserDialog2.ShowDialog(Me) <> DialogResult.OK Then Exit Sub

        If Len(FolderBrowserDialog2.SelectedPath) > 0 Then
            txtDataACCVCH.Text = FolderBrowserDialog2.SelectedPath & "\"
        End If
    End Sub

    Private Sub GroupBox4_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox4.Enter

    End Sub


    ''' <summary>
    ''' Exports inventory vouchers with the same setup as the account export, except that each of
    ''' the four checkboxes decides whether its section writer runs.
    ''' </summary>
    Private Sub CmdSaveInvVoucher_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSaveInvVoucher.Click
        On Error Resume Next

        If Me.CheckSaleInv.Checked = False And Me.CheckPurcInv.Checked = False And _
           Me.CheckSaleRtnInv.Checked = False And Me.CheckPurcRtnInv.Checked = False Then

            MsgBox("Please Select Any Master To Import !", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "")
        Else

            Kill(My.Application.Info.DirectoryPath + "\MasterSavingLog.txt")

            M_Quit = False
            M_DirectQuit = False

            CmdSave.Enabled = False
            lblStatus.Visible = True
            lblStatus.Text = "Please Wait While Checking Masters"

            System.Windows.Forms.Application.DoEvents()

            Dim RecSet As New ADODB.Recordset

            C_MC = New DEN21.MasterConfig

            Dim ModelName As String

            If Dollar_Comp_Dets.DbType = 1 Then
                ModelName = "Acc_Model"
            Else
                ModelName = "SQL_Model"
            End If

            g_Provider = Busy_Comp_Dets.DbType

            InValMSG = C_MC.ActivateAddOn(DollarConn_ConnectionString, DollarDBConn_ConnectionString, ModelName)

            If InValMSG <> "Sucess" Then
                CmdSave.Enabled = True
                lblStatus.Visible = False
                MsgBox(InValMSG, MsgBoxStyle.Critical, "Can't Open Dollar Company")
                Return
            End If


            Dim ConfigInfo As New DEN21.ConfigurationInfo

            UdtActConfig = ConfigInfo.LoadConfigAccount
            UdtInvConfig = ConfigInfo.LoadConfigInventory


            Dim useMOdel As Boolean = True

            If DierectTranssfer = True And Hex(CreateObject("scripting.filesystemobject").GetDrive("c").SerialNumber) = "E28F0A05" Then
                useMOdel = False
            End If

            C_MC.UDT_COunt = 0

            C_MC.CheckConfig(System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\Comfig XML\BusyConfig.xml")


            If C_MC.UDT_COunt > 1 And useMOdel = True Then
                FrmConfigNotMatch.P_UDTCount = C_MC.UDT_COunt
                FrmConfigNotMatch.Udt_Mismatch = C_MC.UDT_MismatchConfig
                FrmConfigNotMatch.ShowDialog()
                Me.Dispose()
                Exit Sub
            End If

            ProgressBar1.Visible = True
            Application.DoEvents()

            ModifyExistingMaster = CheckBoxModify.Checked

            If ModifyExistingMaster = True Then ImportNewMasterOnly = False Else ImportNewMasterOnly = True

            ReDim UDT_LogArray(9999)
            UDT_Row = 1

            If Dollar_Comp_Dets.FinYrStartDate = Busy_Comp_Dets.FinYrStartDate Then
                ImportMasterOpening = True
            Else
                ImportMasterOpening = False
            End If

            If DateDiff("d", Dollar_Comp_Dets.FinYrStartDate, Now) > 10000 Then
                ImportMasterOpening = True
            End If

            ListBox1.Items.Clear()
            SaveLog("Master", "Name", "Status")
            SaveStrInArray("--------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------")
            SaveMasterLogFile("Start Import Masters")


            Dim f_Path As String
            Dim F_PathT As String
            Dim SW As StreamWriter
            f_Path = txtDataInvVCH.Text & "DayBook.xml"

            F_PathT = txtDataInvVCH.Text & "DayBook.xml"

            Kill(F_PathT)       ' Kill Old file
            ' The order matters: the header from XML_Inv_Start must come first, sections follow in
            ' the order sale, purchase, sale return, purchase return, and XML_Inv_End comes last.
            XML_Inv_Start(F_PathT)


            If Me.CheckSaleInv.Checked = True Then
                XML_Inv_Sale(F_PathT)
            End If

            If Me.CheckPurcInv.Checked = True Then
                XML_Inv_Purchase(F_PathT)
            End If

            If Me.CheckSaleRtnInv.Checked = True Then
                XML_Inv_Sale_Return(F_PathT)
            End If

            If Me.CheckPurcRtnInv.Checked = True Then
                XML_Inv_Purchase_Return(F_PathT)
            End If

            XML_Inv_End(F_PathT)


            If System.IO.File.Exists(f_Path) <> True Then
                SW = System.IO.File.CreateText(f_Path)
                SW.WriteLine("")
            Else
                SW = System.IO.File.AppendText(f_Path)
            End If

            SW.Close()
            CompactDataBase(C_MC)

            SaveStrInArray("--------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------")
            Dim j As Long

            For j = 1 To UDT_Row
                ListBox1.Items.Add(UDT_LogArray(j))
            Next
            BusyConn.Close()
            DollarConn.Close()
            C_MC.DeActivateAddOn()
            FrmErrorList.P_Type = 1

            Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Fills the inventory voucher folder read by CmdSaveInvVoucher_Click, with a trailing
    ''' backslash added.
    ''' </summary>
    Private Sub InvVouBrows_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InvVouBrows.Click
        On Error Resume Next

        If FolderBrowserDialog2.ShowDialog(Me) <> DialogResult.OK Then Exit Sub

        If Len(FolderBrowserDialog2.SelectedPath) > 0 Then
            txtDataInvVCH.Text = FolderBrowserDialog2.SelectedPath & "\"
        End If
    End Sub
    ''' <summary>
    ''' Writes the opening of the import request. Print adds no line breaks, so the tags run
    ''' together on one line. Errors are ignored, so a failed open silently leaves nothing written.
    ''' </summary>
    Private Function XML_Inv_Start(ByVal V_Path As String)
        On Error Resume Next
        ' FreeFile picks an unused file number, and it is kept in the shared fileNumber2 so the
        ' section writers and XML_Inv_End write to the same open file.
        fileNumber2 = FreeFile()
        ' OpenMode.Output creates the file or truncates an existing one, so any earlier content is
        ' lost.
        FileOpen(fileNumber2, V_Path, OpenMode.Output)

        Print(fileNumber2, "<ENVELOPE>")
        Print(fileNumber2, "<HEADER>")
        Print(fileNumber2, "<TALLYREQUEST>Import Data</TALLYREQUEST>")
        Print(fileNumber2, "</HEADER>")
        Print(fileNumber2, "<BODY>")
        Print(fileNumber2, "<IMPORTDATA>")
        Print(fileNumber2, "<REQUESTDESC>")
        Print(fileNumber2, "<REPORTNAME>All Masters</REPORTNAME>")
        Print(fileNumber2, "<STATICVARIABLES>")
        ' The current company name is a fixed literal rather than taken from the selected company.
        Print(fileNumber2, "<SVCURRENTCOMPANY>Demo Test</SVCURRENTCOMPANY>")
        Print(fileNumber2, "</STATICVARIABLES>")
        Print(fileNumber2, "</REQUESTDESC>")
        ' REQUESTDATA, IMPORTDATA, BODY and ENVELOPE are left open and the file is not closed, so
        ' the XML stays incomplete until later writers add the vouchers and closing tags.
        Print(fileNumber2, "<REQUESTDATA>")


    End Function

End Class
