' Reads master records from the Master1 table over ADODB, imports them one at a time, and compares
' pairs of test masters field by field. LoadMastersFromBusy queries BusyConn by master type and an
' optional code list, then walks the rows in code order, updating the progress bar and status
' label, passing each row to InitMasterUdt and logging the LastMasterStatus it leaves behind. The
' checkbox, list and button handlers show each "Selected Master" button and open
' FrmSelectedMaster; the shared SelectedMasterCodes value carries each button's Tag into the
' dialog and the picked codes back out. CmdMismatch_Click requires at least one ticked box and
' resets the modify flags and the log array. It then calls CompareMastersFromBusy for each ticked
' type, with Items last, and finally closes BusyConn and DollarConn and disposes the form.
' CompareMastersFromBusy pairs records named Busy… with records named Dollar… by sort position and
' logs every differing field.
Partial Public Class FrmImportMasters
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Looks up a master by both code and master type and returns its alias, or "" when no row
    ''' matches. Val turns Code into a number first, so "12abc" searches code 12 and non-numeric
    ''' text searches code 0. Under On Error Resume Next, a failed open leaves the preset "" as the
    ''' result instead of raising.
    ''' </summary>
    Private Function V_MSCode_Alias(ByVal Code As Object, MType As Object) As Object
        '====================================================
        'Purpose : Returns Master's Alias From Master1 Table
        '====================================================
        On Error Resume Next
        Dim RsTemp As ADODB.Recordset
        Dim iNumber As Integer
        Dim strValue As String
        V_MSCode_Alias = ""
        RsTemp = New ADODB.Recordset
        iNumber = 1
        strValue = ""
        ' A client-side cursor is set before Open so that RecordCount holds the true row count
        ' that the check below relies on.
        RsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RsTemp.Open("select * from master1 where  Code= " & Val(Code) & " and mastertype = " & Val(MType) & "", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        If RsTemp.RecordCount > 0 Then
            V_MSCode_Alias = RsTemp("alias").Value
        End If
    End Function

    ''' <summary>
    ''' Runs a query on BusyConn with its ? placeholders filled from P_Values in order.
    ''' </summary>
    Private Function V_Query(ByVal P_Sql As String, ByVal ParamArray P_Values() As Object) As ADODB.Recordset
        Dim Cmd As New ADODB.Command
        ' The command is bound to BusyConn, so every call runs against that connection; the
        ' placeholders are filled by position from P_Values, first value to first ?.
        Cmd.ActiveConnection = BusyConn
        Cmd.CommandText = P_Sql
        V_Query = Cmd.Execute(Nothing, P_Values, -1)
    End Function

    ''' <summary>
    ''' A name cleaned as the voucher writers clean it: ampersands, quotes, angle brackets, Ø and ±
    ''' become spaces and colons are dropped.
    ''' </summary>
    Private Function V_CleanName(ByVal P_Name As Object) As String
        ' Concatenating with "" turns Nothing into an empty string before the replacements run.
        ' For example, "A&B:C" becomes "A B:C" after the ampersand step and "A BC" once the colon
        ' is dropped.
        V_CleanName = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(P_Name & "", "&", " "), Chr(34), " "), "'", " "), "<", " "), ">", " "), ":", ""), "Ø", " "), "±", " ")
    End Function

    ''' <summary>
    ''' Returns the Name of the first Master1 row with this code, or "" if there is none. Unlike
    ''' V_MSCode_Alias, it does not filter on master type, so if a code appears under several types,
    ''' the row returned is whichever one the query yields first.
    ''' </summary>
    Private Function V_MSCode_Name(ByVal Code As Object) As Object
        '====================================================
        'Purpose : Returns Master's Name From Master1 Table
        '====================================================
        On Error Resume Next
        Dim RsTemp As ADODB.Recordset
        Dim iNumber As Integer
        Dim strValue As String
        V_MSCode_Name = ""
        RsTemp = New ADODB.Recordset
        iNumber = 1
        strValue = ""
        RsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RsTemp.Open("select * from master1 where  Code= " & Val(Code) & " ", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        If RsTemp.RecordCount > 0 Then
            V_MSCode_Name = RsTemp("Name").Value
        End If
    End Function

    ''' <summary>
    ''' Works the same way as V_MSCode_Name, but returns the ParentGrp column, and "" when no row
    ''' has the code.
    ''' </summary>
    Private Function V_MSCode_parentgrp(ByVal Code As Object) As Object
        '====================================================
        'Purpose : Returns Master's Parent Group From Master1 Table
        '====================================================
        On Error Resume Next
        Dim RsTemp As ADODB.Recordset
        Dim iNumber As Integer
        Dim strValue As String
        V_MSCode_parentgrp = ""
        RsTemp = New ADODB.Recordset
        iNumber = 1
        strValue = ""
        RsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RsTemp.Open("select * from master1 where  Code= " & Val(Code) & " ", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        If RsTemp.RecordCount > 0 Then
            V_MSCode_parentgrp = RsTemp("ParentGrp").Value
        End If
    End Function

    ''' <summary>
    ''' Imports every master of one type, or only the listed codes, in ascending code order. Each
    ''' row goes to InitMasterUdt, and the global LastMasterStatus that call leaves is written to
    ''' the error log under the master's name.
    ''' </summary>
    Public Sub LoadMastersFromBusy(ByVal P_MasterType As Integer, ByVal P_MasterName As String, Optional ByVal SelectedOnly As String = "-1")
        On Error Resume Next
        Dim RsTemp As ADODB.Recordset
        Dim iNumber As Integer
        Dim strValue As String
        RsTemp = New ADODB.Recordset
        iNumber = 1
        strValue = ""
        RsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' An empty selection is treated like "-1", which means no code filter and therefore all
        ' masters of the type.
        If SelectedOnly = "" Then SelectedOnly = "-1"
        ' Each comma-separated entry is passed through Val before being joined into the IN list,
        ' so a selection of "3,x,7" becomes "Code In (3,0,7)".
        If SelectedOnly <> "-1" Then strValue = " and Code In (" & String.Join(",", SelectedOnly.Split(","c).Select(Function(s) Val(s))) & ")"

        ' Sale and purchase types are narrowed further to rows whose I6 column equals
        ' GSTMasterType.
        If P_MasterType = BusyMasterTypeEnum.SaleType Or P_MasterType = BusyMasterTypeEnum.PurchaseType Then
            strValue = strValue & " and I6=" & GSTMasterType
        End If

        RsTemp.Open("Select * From Master1  Where   MasterType=" & P_MasterType & strValue & "  Order By Code ", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)

        ' A separator line and the total row count are logged before the loop, so an empty result
        ' is still recorded in the log.
        SaveErrorToErrorLogFile("=======================================================", "", "", "", "")
        SaveErrorToErrorLogFile("Masters", P_MasterName, "Total Records", RsTemp.RecordCount, "")
        If RsTemp.RecordCount = 0 Then Exit Sub

        Do Until RsTemp.EOF

            ' QuitProcess is checked before each row, so a quit leaves the rows already imported
            ' in place and skips the rest.
            If QuitProcess() = True Then Exit Sub
            ' Both globals are cleared before each row so that a status left by the previous
            ' master cannot be logged against this one.
            LastMasterStatus = ""
            LastMasterCreated = 0
            ' Progress and the label are updated only when a name is given. With an empty name,
            ' the label keeps its earlier text, which the next line still writes to the master
            ' log.
            If P_MasterName <> "" Then
                ' iNumber starts at 1, so the bar reaches 100 on the last row; for example, row 3
                ' of 12 gives 3 / 12 * 100 = 25.
                ProgressBar1.Value = iNumber / RsTemp.RecordCount * 100
                lblStatus.Text = "Please Wait While Saving " & P_MasterName & " Master  (" & RsTemp("Name").Value & ") ( " & iNumber & " Out of " & RsTemp.RecordCount & " )"
            End If
            ' Lets the form repaint and handle pending clicks between rows, because the whole
            ' import runs on the UI thread.
            System.Windows.Forms.Application.DoEvents()
            SaveMasterLogFile("Saving " & lblStatus.Text)
            InitMasterUdt(P_MasterType, RsTemp)
            SaveMasterLogFile("Completed" & vbCrLf & "==============================================")
            ' When InitMasterUdt sets no status, the row is reported as skipped because the master
            ' already exists.
            If LastMasterStatus = "" Then LastMasterStatus = "Import Skipped As Master Already Exist"
            SaveErrorToErrorLogFile(RsTemp("Name").Value, LastMasterStatus, "", "", "")
            iNumber = iNumber + 1
            RsTemp.MoveNext()
        Loop
    End Sub
    ''' <summary>
    ''' Copies the button's Tag into the shared SelectedMasterCodes before the dialog opens and
    ''' copies it back after the dialog closes. Each button therefore keeps its own code list
    ''' between openings, and CmdMismatch_Click passes that list on. The other picker buttons follow
    ''' the same round trip with their own master names and types.
    ''' </summary>
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        On Error Resume Next 'Please Ignore Any Errors on this Screen
        SelectedMasterCodes = Button2.Tag
        FrmSelectedMaster.Mastername = "Account Master"
        FrmSelectedMaster.ParentMasterType = BusyMasterTypeEnum.AccountGroups
        FrmSelectedMaster.MasterType = BusyMasterTypeEnum.Accounts
        FrmSelectedMaster.ShowDialog(Me)
        Button2.Tag = SelectedMasterCodes
    End Sub

    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        On Error Resume Next 'Please Ignore Any Errors on this Screen
        SelectedMasterCodes = Button3.Tag
        FrmSelectedMaster.Mastername = "Item Group Master"
        FrmSelectedMaster.ParentMasterType = BusyMasterTypeEnum.ItemGroups
        ' For item groups, both the parent type and the listed type are ItemGroups.
        FrmSelectedMaster.MasterType = BusyMasterTypeEnum.ItemGroups
        FrmSelectedMaster.ShowDialog(Me)
        Button3.Tag = SelectedMasterCodes
    End Sub

    Private Sub Button4_Click(sender As System.Object, e As System.EventArgs) Handles Button4.Click
        On Error Resume Next 'Please Ignore Any Errors on this Screen
        SelectedMasterCodes = Button4.Tag
        FrmSelectedMaster.Mastername = "Item Master"
        FrmSelectedMaster.ParentMasterType = BusyMasterTypeEnum.ItemGroups
        FrmSelectedMaster.MasterType = BusyMasterTypeEnum.Items
        FrmSelectedMaster.ShowDialog(Me)
        Button4.Tag = SelectedMasterCodes
    End Sub

    Private Sub Button5_Click(sender As System.Object, e As System.EventArgs) Handles Button5.Click
        On Error Resume Next 'Please Ignore Any Errors on this Screen
        SelectedMasterCodes = Button5.Tag
        FrmSelectedMaster.Mastername = "Item Unit Master"
        ' Units have no parent master type, so 0 is passed as the parent type.
        FrmSelectedMaster.ParentMasterType = 0
        FrmSelectedMaster.MasterType = BusyMasterTypeEnum.ItemUnits
        FrmSelectedMaster.ShowDialog(Me)
        Button5.Tag = SelectedMasterCodes
    End Sub

    ''' <summary>
    ''' Hides the list and button first, then shows the list only when the box is ticked. The picker
    ''' button appears only if the list already reads "Selected Master". Checkboxes 7 through 10
    ''' follow the same pattern for their own list and button.
    ''' </summary>
    Private Sub CheckBox6_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox6.CheckedChanged
        On Error Resume Next 'Please Ignore Any Errors on this Screen
        Button6.Visible = False
        ListMCGroup.Visible = False
        If CheckBox6.Checked = True Then
            ListMCGroup.Visible = True
            If ListMCGroup.Text.ToString = "Selected Master" Then
                Button6.Visible = True
            End If
        End If
    End Sub

    Private Sub CheckBox7_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox7.CheckedChanged
        On Error Resume Next 'Please Ignore Any Errors on this Screen
        Button7.Visible = False
        ListMC.Visible = False
        If CheckBox7.Checked = True Then
            ListMC.Visible = True
            If ListMC.Text.ToString = "Selected Master" Then
                Button7.Visible = True
            End If
        End If
    End Sub
    Private Sub CheckBox8_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox8.CheckedChanged
        On Error Resume Next 'Please Ignore Any Errors on this Screen
        Button8.Visible = False
        ListTaxCat.Visible = False
        If CheckBox8.Checked = True Then
            ListTaxCat.Visible = True
            If ListTaxCat.Text.ToString = "Selected Master" Then
                Button8.Visible = True
            End If
        End If
    End Sub

    Private Sub CheckBox9_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox9.CheckedChanged
        On Error Resume Next 'Please Ignore Any Errors on this Screen
        Button9.Visible = False
        ListST.Visible = False
        If CheckBox9.Checked = True Then
            ListST.Visible = True
            If ListST.Text.ToString = "Selected Master" Then
                Button9.Visible = True
            End If
        End If
    End Sub
    Private Sub CheckBox10_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox10.CheckedChanged
        On Error Resume Next 'Please Ignore Any Errors on this Screen
        Button10.Visible = False
        ListPT.Visible = False
        If CheckBox10.Checked = True Then
            ListPT.Visible = True
            If ListPT.Text.ToString = "Selected Master" Then
                Button10.Visible = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Choosing "Selected Master" shows the picker button and moves focus to it; any other choice
    ''' hides the button again. The ListMC, ListPT, ListTaxCat and ListST handlers work the same way
    ''' with their own buttons.
    ''' </summary>
    Private Sub ListMCGroup_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListMCGroup.SelectedIndexChanged
        On Error Resume Next 'Please Ignore Any Errors on this Screen
        If ListMCGroup.SelectedItem.ToString = "Selected Master" Then
            Button6.Visible = True
            Button6.Focus()
        Else
            Button6.Visible = False
        End If
    End Sub

    Private Sub ListMC_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListMC.SelectedIndexChanged
        On Error Resume Next 'Please Ignore Any Errors on this Screen
        If ListMC.SelectedItem.ToString = "Selected Master" Then
            Button7.Visible = True
            Button7.Focus()
        Else
            Button7.Visible = False
        End If
    End Sub

    Private Sub Button8_Click(sender As System.Object, e As System.EventArgs) Handles Button8.Click
        On Error Resume Next 'Please Ignore Any Errors on this Screen
        SelectedMasterCodes = Button8.Tag
        FrmSelectedMaster.Mastername = "Tax Category Master"
        FrmSelectedMaster.ParentMasterType = 0
        FrmSelectedMaster.MasterType = BusyMasterTypeEnum.Tax_Rule
        FrmSelectedMaster.ShowDialog(Me)
        Button8.Tag = SelectedMasterCodes
    End Sub

    Private Sub Button9_Click(sender As System.Object, e As System.EventArgs) Handles Button9.Click
        On Error Resume Next 'Please Ignore Any Errors on this Screen
        SelectedMasterCodes = Button9.Tag
        FrmSelectedMaster.Mastername = "Sale Type Master"
        FrmSelectedMaster.ParentMasterType = 0
        FrmSelectedMaster.MasterType = BusyMasterTypeEnum.SaleType
        FrmSelectedMaster.ShowDialog(Me)
        Button9.Tag = SelectedMasterCodes
    End Sub

    Private Sub Button10_Click(sender As System.Object, e As System.EventArgs) Handles Button10.Click
        On Error Resume Next 'Please Ignore Any Errors on this Screen
        SelectedMasterCodes = Button10.Tag
        FrmSelectedMaster.Mastername = "Purchase Type Master"
        FrmSelectedMaster.ParentMasterType = 0
        FrmSelectedMaster.MasterType = BusyMasterTypeEnum.PurchaseType
        FrmSelectedMaster.ShowDialog(Me)
        Button10.Tag = SelectedMasterCodes
    End Sub

    Private Sub ListPT_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListPT.SelectedIndexChanged
        On Error Resume Next 'Please Ignore Any Errors on this Screen
        If ListPT.SelectedItem.ToString = "Selected Master" Then
            Button10.Visible = True
            Button10.Focus()
        Else
            Button10.Visible = False
        End If
    End Sub

    Private Sub Button6_Click(sender As System.Object, e As System.EventArgs) Handles Button6.Click
        On Error Resume Next 'Please Ignore Any Errors on this Screen
        SelectedMasterCodes = Button6.Tag
        FrmSelectedMaster.Mastername = "Material Center Group Master"
        ' Material center groups use CostCenterGroups as both the parent type and the listed type.
        FrmSelectedMaster.ParentMasterType = BusyMasterTypeEnum.CostCenterGroups
        FrmSelectedMaster.MasterType = BusyMasterTypeEnum.CostCenterGroups
        FrmSelectedMaster.ShowDialog(Me)
        Button6.Tag = SelectedMasterCodes
    End Sub
    Private Sub Button7_Click(sender As System.Object, e As System.EventArgs) Handles Button7.Click
        On Error Resume Next 'Please Ignore Any Errors on this Screen
        SelectedMasterCodes = Button7.Tag
        FrmSelectedMaster.Mastername = "Material Center Master"
        ' Material centers are listed under CostCenterGroups as their parent type.
        FrmSelectedMaster.ParentMasterType = BusyMasterTypeEnum.CostCenterGroups
        FrmSelectedMaster.MasterType = BusyMasterTypeEnum.CostCenters
        FrmSelectedMaster.ShowDialog(Me)
        Button7.Tag = SelectedMasterCodes
    End Sub

    Private Sub ListTaxCat_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListTaxCat.SelectedIndexChanged
        On Error Resume Next 'Please Ignore Any Errors on this Screen
        If ListTaxCat.SelectedItem.ToString = "Selected Master" Then
            Button8.Visible = True
            Button8.Focus()
        Else
            Button8.Visible = False
        End If
    End Sub


    Private Sub ListST_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListST.SelectedIndexChanged
        On Error Resume Next 'Please Ignore Any Errors on this Screen
        If ListST.SelectedItem.ToString = "Selected Master" Then
            Button9.Visible = True
            Button9.Focus()
        Else
            Button9.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Setting each box's Checked property raises that box's own CheckedChanged handler, so boxes 6
    ''' to 10 also show or hide their lists and buttons here.
    ''' </summary>
    Private Sub CheckBoxSelectAll_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBoxSelectAll.CheckedChanged
        On Error Resume Next 'Please Ignore Any Errors on this Screen
        CheckBox1.Checked = CheckBoxSelectAll.Checked
        CheckBox2.Checked = CheckBoxSelectAll.Checked
        CheckBox3.Checked = CheckBoxSelectAll.Checked
        CheckBox4.Checked = CheckBoxSelectAll.Checked
        CheckBox5.Checked = CheckBoxSelectAll.Checked
        CheckBox6.Checked = CheckBoxSelectAll.Checked
        CheckBox7.Checked = CheckBoxSelectAll.Checked
        CheckBox8.Checked = CheckBoxSelectAll.Checked
        CheckBox9.Checked = CheckBoxSelectAll.Checked
        CheckBox10.Checked = CheckBoxSelectAll.Checked
        CheckBox11.Checked = CheckBoxSelectAll.Checked
        CheckBox12.Checked = CheckBoxSelectAll.Checked
        CheckBox13.Checked = CheckBoxSelectAll.Checked
    End Sub

    ''' <summary>
    ''' The handler does nothing. The box's state is read only when CmdMismatch_Click starts, so
    ''' changing it mid-run has no effect on that run.
    ''' </summary>
    Private Sub CheckBoxModify_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBoxModify.CheckedChanged
    End Sub

    Private Sub CmdMismatch_Click(sender As System.Object, e As System.EventArgs) Handles CmdMismatch.Click
        On Error Resume Next 'Please Ignore Any Errors on this Screen

        ' All thirteen master checkboxes must be clear for the run to stop here with a message.
        If CheckBox1.Checked = False And CheckBox2.Checked = False And CheckBox3.Checked = False And CheckBox4.Checked = False And CheckBox5.Checked = False And
            CheckBox6.Checked = False And CheckBox7.Checked = False And CheckBox8.Checked = False And CheckBox9.Checked = False And CheckBox10.Checked = False And
            CheckBox11.Checked = False And CheckBox12.Checked = False And CheckBox13.Checked = False Then
            MsgBox("Please Select Any Master To Compare !", MsgBoxStyle.Critical, "")
            Exit Sub
        End If

        SaveCompareLogFile("________________________", "_______________________________________")
        ' Each run opens with a timestamped header in the compare log, framed by two separator
        ' lines.
        SaveCompareLogFile(Now, "Start Compare Masters")
        SaveCompareLogFile("________________________", "_______________________________________")

        M_Quit = False
        M_DirectQuit = False
        CmdSave.Enabled = False
        lblStatus.Visible = True
        lblStatus.Text = "Please Wait While Checking Masters"
        System.Windows.Forms.Application.DoEvents()

        Dim RsTemp As ADODB.Recordset
        RsTemp = New ADODB.Recordset

        ProgressBar1.Visible = True
        System.Windows.Forms.Application.DoEvents()
        ModifyExistingMaster = CheckBoxModify.Checked
        ' ImportNewMasterOnly is always set to the opposite of ModifyExistingMaster.
        If ModifyExistingMaster = True Then : ImportNewMasterOnly = False : Else : ImportNewMasterOnly = True : End If
        ' ReDim without Preserve discards earlier log entries and allocates slots 0 to 9999;
        ' logging restarts at row 1.
        ReDim UDT_LogArray(9999)
        UDT_Row = 1

        ListBox1.Items.Clear()
        If CheckBox1.Checked = True Then
            ' Each ticked type is compared in turn, and a quit after any type jumps straight to
            ' EndCompare, which skips the remaining types.
            CompareMastersFromBusy(BusyMasterTypeEnum.AccountGroups, "Account Group", Button1.Tag)
            If QuitProcess() = True Then GoTo EndCompare
        End If

        If CheckBox2.Checked = True Then
            CompareMastersFromBusy(BusyMasterTypeEnum.Accounts, "Account", Button2.Tag)
            If QuitProcess() = True Then GoTo EndCompare
        End If

        If CheckBox3.Checked = True Then
            CompareMastersFromBusy(BusyMasterTypeEnum.ItemGroups, "Item  Group", Button3.Tag)
            If QuitProcess() = True Then GoTo EndCompare
        End If

        If CheckBox5.Checked = True Then
            CompareMastersFromBusy(BusyMasterTypeEnum.ItemUnits, "Item Unit", Button5.Tag)
            If QuitProcess() = True Then GoTo EndCompare
        End If

        If CheckBox6.Checked = True Then
            CompareMastersFromBusy(BusyMasterTypeEnum.CostCenterGroups, "Material Center Group", Button6.Tag)
            If QuitProcess() = True Then GoTo EndCompare
        End If

        If CheckBox7.Checked = True Then
            CompareMastersFromBusy(BusyMasterTypeEnum.CostCenters, "Material Center", Button7.Tag)
            If QuitProcess() = True Then GoTo EndCompare
        End If

        If CheckBox8.Checked = True Then
            CompareMastersFromBusy(BusyMasterTypeEnum.Tax_Rule, "Tax Category", Button9.Tag)
            If QuitProcess() = True Then GoTo EndCompare
        End If

        If CheckBox9.Checked = True Then
            CompareMastersFromBusy(BusyMasterTypeEnum.SaleType, "Sale Type", Button9.Tag)
            If QuitProcess() = True Then GoTo EndCompare
        End If

        If CheckBox10.Checked = True Then
            CompareMastersFromBusy(BusyMasterTypeEnum.PurchaseType, "Purc. Type", Button10.Tag)
            If QuitProcess() = True Then GoTo EndCompare
        End If
        If CheckBox11.Checked = True Then
            CompareMastersFromBusy(BusyMasterTypeEnum.BillSundry, "Bill Sundry", Button5.Tag)
            If QuitProcess() = True Then GoTo EndCompare
        End If
        If CheckBox12.Checked = True Then
            CompareMastersFromBusy(BusyMasterTypeEnum.SalesMan, "Sales Man", Button10.Tag)
            If QuitProcess() = True Then GoTo EndCompare
        End If
        If CheckBox13.Checked = True Then
            CompareMastersFromBusy(BusyMasterTypeEnum.BillOfMaterial, "Bill of Material", Button10.Tag)
            If QuitProcess() = True Then GoTo EndCompare
        End If

        ' Items are compared last, after groups, units, centers, tax categories, sale and purchase
        ' types, bill sundries, salesmen and bills of material.
        If CheckBox4.Checked = True Then
            CompareMastersFromBusy(BusyMasterTypeEnum.Items, "Item", Button4.Tag)
            If QuitProcess() = True Then GoTo EndCompare
        End If
' Reached both after a full run and on quit. It closes both connections and disposes the form, so
' nothing further can run on them from this form.
EndCompare:
        BusyConn.Close()
        DollarConn.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Compares records named Busy to Busy5 against records named Dollar to Dollar5 within one
    ''' master type, and writes every differing field to the compare log. Nothing is written to the
    ''' database.
    ''' </summary>
    Private Sub CompareMastersFromBusy(ByVal P_MasterType As Integer, ByVal P_MasterName As String, Optional ByVal SelectedOnly As String = "-1")
        On Error Resume Next
        Dim RsBusy As ADODB.Recordset
        Dim RsDollar As ADODB.Recordset

        Dim iNumber As Integer
        Dim strValue As String
        Dim BusyValue As String
        Dim DollarValue As String

        Dim FoundMismatch As Boolean

        RsBusy = New ADODB.Recordset
        RsDollar = New ADODB.Recordset

        iNumber = 1
        strValue = ""

        RsBusy.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Both recordsets use client-side cursors so that the RecordCount checks below see real
        ' counts.
        RsDollar.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        If SelectedOnly = "" Then SelectedOnly = "-1"
        If SelectedOnly <> "-1" Then strValue = " and Code In (" & SelectedOnly & ")"

        If P_MasterType = BusyMasterTypeEnum.SaleType Or P_MasterType = BusyMasterTypeEnum.PurchaseType Then
            strValue = strValue & " and I6=" & GSTMasterType
        End If

        ' Both queries run on DollarConn and sort by name, so records pair up by position. For
        ' example, with Busy and Busy2 on one side and Dollar and Dollar1 on the other, Busy is
        ' compared with Dollar and Busy2 with Dollar1.
        RsBusy.Open("Select * From Master1  Where   MasterType=" & P_MasterType & " and Name  IN ('Busy','Busy1','Busy2','Busy3','Busy4','Busy5')   Order By Name ", DollarConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        RsDollar.Open("Select * From Master1  Where   MasterType=" & P_MasterType & " and Name   IN ('Dollar','Dollar1','Dollar2','Dollar3','Dollar4','Dollar5')     Order By Name   ", DollarConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)

        ' A missing Busy set is logged and the method stops. The Dollar set is checked only after
        ' the Busy set has been found.
        If RsBusy.RecordCount = 0 Then SaveCompareLogFile(P_MasterName, "'Busy' Master Not Found , Import 'Busy' Master From Busy Company") : Exit Sub
        If RsDollar.RecordCount = 0 Then SaveCompareLogFile(P_MasterName, "'Dollar' Master Not Found , Import 'Dollar' Master From Busy Company") : Exit Sub

        FoundMismatch = False
        ' The loop runs over the 'Dollar' records; RsBusy is moved in step with it.
        Do Until RsDollar.EOF
            FoundMismatch = False
            ' Fields are compared by position starting at index 1, so field 0 is never compared.
            ' Both recordsets select * from the same table, so position n names the same column on
            ' both sides.
            For iNumber = 1 To RsBusy.Fields.Count - 1
                ' Each differing field is logged as its name, the Busy value and the Dollar value,
                ' separated by pipes.
                If RsBusy.Fields(iNumber).Value <> RsDollar.Fields(iNumber).Value Then
                    BusyValue = ""
                    DollarValue = ""
                    BusyValue = RsBusy.Fields(iNumber).Value
                    DollarValue = RsDollar.Fields(iNumber).Value
                    SaveCompareLogFile(P_MasterName, RsBusy.Fields(iNumber).Name & "   |    " & BusyValue & "   |     " & DollarValue)
                    FoundMismatch = True
                End If
            Next
            ' A separator line is added only after a record pair that had at least one difference.
            If FoundMismatch = True Then SaveCompareLogFile("________________________", "_______________________________________")
            RsDollar.MoveNext()
            ' RsBusy advances together with RsDollar so that the pairing by position holds for the
            ' next record.
            RsBusy.MoveNext()
        Loop
    End Sub
#Region "Define Local Variables"
#End Region
End Class
