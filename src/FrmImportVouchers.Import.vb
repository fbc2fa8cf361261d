' Imports vouchers from a source company into a target company, one day and one ticked voucher
' type at a time, and logs each voucher to the DollarTBSummary table and the list box.
' CmdSave_Click checks the selection, opens the target company through the add-on and loads its
' configuration. It then collects the source's series codes and calls LoadVouchersFromBusy for
' each day and box. After each box it checks QuitProcess, and CmdQuit_Click sets M_Quit while a
' run is showing its progress bar. The lookup helpers guard their queries with On Error Resume
' Next, so a failed lookup leaves the function's default of 0, False or an empty string.
Imports System.Data.SqlClient

Partial Public Class FrmImportVouchers
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Read by SetRomanDate_2_NepaliDate to decide whether dates are looked up in the Nepali date
    ''' table.
    ''' </summary>
    Dim CompInfo As DEN21.CompanyInfo.udtCompanyInfo
    ''' <summary>
    ''' Set only by CmdQuit_Click during a run and cleared at the start of each run.
    ''' </summary>
    Dim M_Quit As Boolean
    Dim DefDateFormat As String = "dd-MM-yyyy"

    ''' <summary>
    ''' Finds the reference code for an item and reference number, matched on left-trimmed RefNo,
    ''' ItemCode and AdjRecType. It returns the first row's RefCode, or 0 when no row matches.
    ''' </summary>
    Private Function getOrderChallanRefCode(ByVal P_ItemCode, ByVal P_refNo, ByVal P_RecType, ByVal P_AdjRecType) As Long

        On Error Resume Next
        Dim RsGrid As New ADODB.Recordset

        getOrderChallanRefCode = 0
        RsGrid.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Quotes in the reference number are doubled, so A'1 goes into the query as 'A''1';
        ' appending an empty string turns Nothing into an empty string first.
        RsGrid = C_EQ.RunSqlQueryReturn("Select RefCode From VchItemRef Where Ltrim(RefNo)='" & Replace(P_refNo & "", "'", "''") & "' and ItemCode=" & P_ItemCode & " and   AdjRecType=" & P_AdjRecType, 1)
        If RsGrid.RecordCount > 0 Then
            getOrderChallanRefCode = RsGrid.Fields("RefCode").Value.ToString
        Else
            getOrderChallanRefCode = 0
        End If

    End Function


    ''' <summary>
    ''' Returns the RefCode of the opening row for a master and reference number. If no row matches,
    ''' reading Fields raises an error that is skipped, so the result stays 0.
    ''' </summary>
    Private Function getRefCode(ByVal P_MasterCode, ByVal P_refNo) As Long

        Dim rs1 As New ADODB.Recordset

        On Error Resume Next

        rs1.Open("Select RefCode From MasterOpening Where    Ltrim(RefNo)='" & Replace(P_refNo & "", "'", "''") & "' and MasterCode=" & P_MasterCode & "", DollarConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)

        getRefCode = rs1.Fields("RefCode").Value.ToString
        rs1.Close()
    End Function
    ''' <summary>
    ''' Reads column B1 of the master's row and converts it to a Boolean; a missing row leaves
    ''' False.
    ''' </summary>
    Private Function IsBillByBillEnable(ByVal P_MasterCode) As Boolean
        Dim rs1 As New ADODB.Recordset
        On Error Resume Next
        rs1.Open("Select B1 From Master1 Where Code=" & P_MasterCode & "", DollarConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)

        IsBillByBillEnable = rs1.Fields("B1").Value.ToString
    End Function
    ''' <summary>
    ''' Records one voucher's outcome twice: as a RecType 2 row in DollarTBSummary under this
    ''' FormID, and as a line in the list box.
    ''' </summary>
    Private Sub SaveLog(ByVal VchType, ByVal StrDate, ByVal VoucherNo, ByVal Status)

        On Error Resume Next

        Dim mVchType, mStrDate, mVoucherNo As String

        ' LSet pads or cuts each value to 20 characters so the list box columns line up; Sales
        ' becomes Sales plus 15 spaces.
        mVchType = LSet(Trim(VchType), 20)
        mStrDate = LSet(Trim(StrDate), 20)
        mVoucherNo = LSet(Trim(VoucherNo), 20)

        MyAtConn.Execute("Insert Into DollarTBSummary  (FormID,RecType,C1,C2,C3,CStatus) Values  ('" & FormID & "',2,'" & Replace(VchType & "", "'", "''") & "','" & Format(StrDate, "dd-MM-yyyy") & "','" & VoucherNo.ToString.Trim.Replace("'", "''") & "','" & Status.ToString.Replace("'", "''") & "')")

        ListBox1.Items.Add(mVchType & " ! " & mStrDate & " ! " & mVoucherNo & " ! " & Status)

    End Sub

    ''' <summary>
    ''' Imports the ticked voucher types into the target company, day by day from the start date to
    ''' the end date, each day's types in the order of the boxes. A confirmed quit stops it; the
    ''' connections are then closed and the form closes, leaving FrmErrorList to show the run's log.
    ''' </summary>
    Private Sub CmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSave.Click
        On Error Resume Next
        Dim Boxes() As CheckBox = {CheckBoxInv1, CheckBoxInv2, CheckBoxInv3, CheckBoxInv4, CheckBoxInv5, CheckBoxInv6, CheckBoxInv7, CheckBoxInv8, CheckBoxInv9, _
                                   CheckBoxAcc1, CheckBoxAcc2, CheckBoxAcc3, CheckBoxAcc4, CheckBoxAcc5, CheckBoxAcc6, CheckBoxOrd1, CheckBoxOrd2, CheckBoxOrd3, CheckBoxOrd4}
        ' Nothing is opened or changed when no box is ticked.
        If Boxes.Any(Function(Box) Box.Checked) = False Then
            MsgBox("Please Select Any Voucher To Import !", MsgBoxStyle.Critical, "")
            Exit Sub
        End If

        ' Both quit flags are cleared so a quit from an earlier run cannot end this one at once.
        M_Quit = False
        M_DirectQuit = False
        CmdSave.Enabled = False
        lblStatus.Visible = True
        lblStatus.Text = "Please Wait While Checking Vouchers"
        ' Lets the form repaint the status label before the slow checks that follow.
        System.Windows.Forms.Application.DoEvents()

        Dim C_MC As New DEN21.MasterConfig
        Dim ModelName As String = "SQL_Model"
        If Dollar_Comp_Dets.DbType = 1 Then ModelName = "Acc_Model"
        Dim InValMSG As String = C_MC.ActivateAddOn(DollarConn_ConnectionString, DollarDBConn_ConnectionString, ModelName)
        ' Only the exact reply "Sucess" counts as success; any other text is shown and the button
        ' is enabled again.
        If InValMSG <> "Sucess" Then
            CmdSave.Enabled = True
            lblStatus.Visible = False
            MsgBox(InValMSG, MsgBoxStyle.Critical, "Can't Open Dollar Company")
            Exit Sub
        End If
        Dim ConfigInfo As New DEN21.ConfigurationInfo
        ' Account and inventory settings are loaded into shared state before any voucher is read.
        UdtActConfig = ConfigInfo.LoadConfigAccount()
        UdtInvConfig = ConfigInfo.LoadConfigInventory()

        ' Every voucher series of the source company (master type 23), as the comma-separated list
        ' LoadVouchersFromBusy puts in its In list; -1 keeps the list from being empty.
        Dim CmdSeries As New ADODB.Command
        Dim RsSeries As ADODB.Recordset
        CmdSeries.ActiveConnection = BusyConn
        CmdSeries.CommandText = "Select Code From Master1 Where MasterType=?"
        RsSeries = CmdSeries.Execute(Nothing, 23)
        SeriesCodeAllowed = "-1"
        Do While RsSeries.EOF = False
            SeriesCodeAllowed = SeriesCodeAllowed & "," & RsSeries.Fields("Code").Value
            RsSeries.MoveNext()
        Loop

        ProgressBar1.Visible = True
        ListBox1.Items.Clear()
        Dim DayNo As Long
        ' The range includes both ends: a start of 01-04-2020 and an end of 03-04-2020 give a
        ' DateDiff of 2, so days 0, 1 and 2 are imported. An end before the start gives no days.
        For DayNo = 0 To DateDiff(DateInterval.Day, CDate(txtStartDate.Text), CDate(txtEndDate.Text))
            For Each Box As CheckBox In Boxes
                ' The box's Tag and Text are passed on, together with "-1" and the day written as
                ' dd-MM-yyyy.
                If Box.Checked = True Then LoadVouchersFromBusy(Box.Tag, Box.Text, "-1", Format(DateAdd(DateInterval.Day, DayNo, CDate(txtStartDate.Text)), "dd-MM-yyyy"))
                ' The quit check runs after every box, ticked or not, so a quit takes effect
                ' within one voucher type.
                If QuitProcess() = True Then GoTo EndImport
            Next
        Next

' Reached both after the last day and after a quit, so the connections are always closed and the
' add-on deactivated.
EndImport:
        BusyConn.Close()
        DollarConn.Close()
        C_MC.DeActivateAddOn()
        ' 2 is the same RecType that SaveLog writes for each voucher.
        FrmErrorList.P_Type = 2
        Me.Close()
    End Sub

    Private Sub CmdQuit_Click(sender As System.Object, e As System.EventArgs) Handles CmdQuit.Click
        ' While a run shows its progress bar, the button only asks the run to stop; the form is
        ' not disposed.
        If ProgressBar1.Visible = True Then
            M_Quit = True
        Else
            FrmAskYesNo.Caption = "Quit"
            FrmAskYesNo.MSG = "Do you want to quit ?"
            FrmAskYesNo.ShowDialog()

            If YesNoID = 1 Then
                Dispose()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Converts a date to the text the target company expects. Non-Nepali companies get dd-MM-yyyy,
    ''' for example 05-03-2020 for 5 March 2020. Otherwise the NepaliDate column of the matching row
    ''' is returned, or yyyy-MM-dd when no row exists.
    ''' </summary>
    Function SetRomanDate_2_NepaliDate(ByVal RomanDate As Date) As String
        Dim RsDate As ADODB.Recordset
        On Error Resume Next
        RsDate = New ADODB.Recordset
        Dim strSql As String
        SetRomanDate_2_NepaliDate = ""
        If Len(Trim(DateString)) > 10 Then Exit Function

        If CompInfo.NepaliCompany = False Then
            SetRomanDate_2_NepaliDate = Format$(RomanDate, DefDateFormat)
            Exit Function
        End If

        ' The date literal is written as the target company's queries take it (#dd-MMM-yyyy#).
        RsDate = C_EQ.RunNepaliSqlQueryReturn("SELECT * FROM Nepalidate where RomanDate = " & GetDateQryStrDollar(RomanDate) & "  ", 1)

        If RsDate.RecordCount > 0 Then
            SetRomanDate_2_NepaliDate = RsDate.Fields("NepaliDate").Value
        Else
            SetRomanDate_2_NepaliDate = Format$(RomanDate, "yyyy-MM-dd")
        End If

    End Function
    ''' <summary>
    ''' Only an exact "D" maps to Dr; "d", an empty string or any other text maps to Cr.
    ''' </summary>
    Public Function MasterDrCr2Code(ByVal DRCR As String) As Long
        MasterDrCr2Code = 0
        If DRCR = "D" Then
            MasterDrCr2Code = DEN21.DrCr_Enum.Dr
        Else
            MasterDrCr2Code = DEN21.DrCr_Enum.Cr
        End If
    End Function
    ''' <summary>
    ''' Setting the three group boxes also fires their own handlers, which set their member boxes
    ''' again.
    ''' </summary>
    Private Sub CmdSelectAll_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CmdSelectAll.CheckedChanged
        On Error Resume Next
        CmdSelectInv.Checked = CmdSelectAll.Checked
        CmdSelectAcc.Checked = CmdSelectAll.Checked
        CmdSelectFeature.Checked = CmdSelectAll.Checked
        CheckBoxInv1.Checked = CmdSelectAll.Checked
        CheckBoxInv2.Checked = CmdSelectAll.Checked
        CheckBoxInv3.Checked = CmdSelectAll.Checked
        CheckBoxInv4.Checked = CmdSelectAll.Checked
        CheckBoxInv5.Checked = CmdSelectAll.Checked
        CheckBoxInv6.Checked = CmdSelectAll.Checked
        CheckBoxInv7.Checked = CmdSelectAll.Checked
        CheckBoxInv8.Checked = CmdSelectAll.Checked
        CheckBoxInv9.Checked = CmdSelectInv.Checked
        CheckBoxAcc1.Checked = CmdSelectAll.Checked
        CheckBoxAcc2.Checked = CmdSelectAll.Checked
        CheckBoxAcc3.Checked = CmdSelectAll.Checked
        CheckBoxAcc4.Checked = CmdSelectAll.Checked
        CheckBoxAcc5.Checked = CmdSelectAll.Checked
        CheckBoxAcc6.Checked = CmdSelectAll.Checked
        CheckBoxOrd1.Checked = CmdSelectAll.Checked
        CheckBoxOrd2.Checked = CmdSelectAll.Checked
        CheckBoxOrd3.Checked = CmdSelectAll.Checked
        CheckBoxOrd4.Checked = CmdSelectAll.Checked
    End Sub

    Private Sub lblStatus_Click(sender As System.Object, e As System.EventArgs) Handles lblStatus.Click

    End Sub
    ''' <summary>
    ''' Maps an instrument code to a number: 1, 2 and 3 stay the same, then 7 gives 4, 8 gives 5, 5
    ''' gives 6, 4 gives 7 and 6 gives 8. For example, 5 returns 6, and any other code returns 0.
    ''' </summary>
    Private Function GetInstNo(ByVal P_InstStr As Integer) As Long

        GetInstNo = 0
        Select Case P_InstStr
            Case "1"
                GetInstNo = 1
            Case "2"
                GetInstNo = 2
            Case "3"
                GetInstNo = 3
            Case "7"
                GetInstNo = 4
            Case "8"
                GetInstNo = 5
            Case "5"
                GetInstNo = 6
            Case "4"
                GetInstNo = 7
            Case "6"
                GetInstNo = 8
            Case Else
                GetInstNo = 0

        End Select


    End Function

    ''' <summary>
    ''' Ticks or clears all nine inventory boxes to match the group box.
    ''' </summary>
    Private Sub CmdSelectInv_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CmdSelectInv.CheckedChanged
        On Error Resume Next
        CheckBoxInv1.Checked = CmdSelectInv.Checked
        CheckBoxInv2.Checked = CmdSelectInv.Checked
        CheckBoxInv3.Checked = CmdSelectInv.Checked
        CheckBoxInv4.Checked = CmdSelectInv.Checked
        CheckBoxInv5.Checked = CmdSelectInv.Checked
        CheckBoxInv6.Checked = CmdSelectInv.Checked
        CheckBoxInv7.Checked = CmdSelectInv.Checked
        CheckBoxInv8.Checked = CmdSelectInv.Checked
        CheckBoxInv9.Checked = CmdSelectInv.Checked
    End Sub

    ''' <summary>
    ''' Ticks or clears the six account boxes to match the group box.
    ''' </summary>
    Private Sub CmdSelectAcc_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CmdSelectAcc.CheckedChanged
        On Error Resume Next
        CheckBoxAcc1.Checked = CmdSelectAcc.Checked
        CheckBoxAcc2.Checked = CmdSelectAcc.Checked
        CheckBoxAcc3.Checked = CmdSelectAcc.Checked
        CheckBoxAcc4.Checked = CmdSelectAcc.Checked
        CheckBoxAcc5.Checked = CmdSelectAcc.Checked
        CheckBoxAcc6.Checked = CmdSelectAcc.Checked
    End Sub

    ''' <summary>
    ''' Ticks or clears the four order boxes to match the group box.
    ''' </summary>
    Private Sub CmdSelectFeature_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CmdSelectFeature.CheckedChanged
        On Error Resume Next
        CheckBoxOrd1.Checked = CmdSelectFeature.Checked
        CheckBoxOrd2.Checked = CmdSelectFeature.Checked
        CheckBoxOrd3.Checked = CmdSelectFeature.Checked
        CheckBoxOrd4.Checked = CmdSelectFeature.Checked
    End Sub

    Private Sub GroupBox3_Enter(sender As System.Object, e As System.EventArgs) Handles GroupBox3.Enter

    End Sub

End Class
