' Loads the vouchers of one numeric type for one date from the database behind BusyConn and passes
' each record to a save routine chosen by that type, updating the form's status labels and
' progress bar as it goes. LoadVouchersFromBusy gets the type's name from GetVchType2Name and
' builds its query from SeriesCodeAllowed, an optional VchCode list cleaned by ToVchCodeList, and
' the date. It then walks the records in VchCode order. Errors are trapped with On Error Resume
' Next and read back from Err after the query and after each save, and a failed save is appended
' to a text file through SaveTextFile.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class FrmImportVouchers
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Pasted unchanged inside the SQL IN clause of the voucher query, so it must already hold a
    ''' comma-separated list of series codes before any load runs.
    ''' </summary>
    Dim SeriesCodeAllowed As String

    ''' <summary>
    ''' Maps a numeric voucher type to its name, and LoadVouchersFromBusy uses that name for status
    ''' text, logging and the save routines; for example, 7 falls to Else and returns "Others".
    ''' </summary>
    Private Function GetVchType2Name(ByVal P_VchType) As Object
        Select Case P_VchType
            Case 2
                GetVchType2Name = "Purchase"
            Case 3
                GetVchType2Name = "Sales Return"
            'Out Ward Mat Rcd Voucher To Busy, Material Received From Party
            Case 4
                GetVchType2Name = "Material Received From Party"
            'Out Ward Stock Transfer , but Inward it is called as Stock Journal
            Case 5
                GetVchType2Name = "Stock Transfer"
            Case 6
                GetVchType2Name = "Production"
            Case 8
                ' 7 is Manufacturing Journal
                GetVchType2Name = "Stock Journal"
            Case 9
                GetVchType2Name = "Sale"
            Case 10
                GetVchType2Name = "Purchase Return"
            Case 11
                'Delivery Note
                GetVchType2Name = "Delivery Note"
            Case 12
                GetVchType2Name = "Sales Order"
            Case 13
                GetVchType2Name = "Purchase Order"

            Case 14
                GetVchType2Name = "Receipt"
            Case 15
                GetVchType2Name = "Contra"
            Case 16
                GetVchType2Name = "Journal"
            Case 17
                GetVchType2Name = "Debit Note"
            Case 18
                GetVchType2Name = "Credit Note"
            Case 19
                GetVchType2Name = "Payment"

            Case 26
                'Sales Quotation Save as Order in Tally
                GetVchType2Name = "Sales Quotation"
            Case 27
                'Purchase Quotation Save as Order in Tally
                GetVchType2Name = "Purchase Quotation"
            Case Else
                ' 20 = Reversing Journal But Ignored By Tally
                ' 21 = Memo  Which Is not Used
                ' 22 =  Job card
                ' 23 = Job Estimation
                GetVchType2Name = "Others"
        End Select
    End Function

    ''' <summary>
    ''' SelectedOnly of "-1" or "" means all vouchers; any other value is read as a comma-separated
    ''' list of VchCodes.
    ''' </summary>
    Private Sub LoadVouchersFromBusy(ByVal P_VchType As Integer, ByVal P_VchName As String, Optional ByVal SelectedOnly As String = "-1", Optional ByVal Datefilter As String = "01-04-2022")
        On Error Resume Next
        Dim rs As New ADODB.Recordset
        Dim rsTask As New ADODB.Recordset
        Dim i As Integer
        Dim BusEndDate As String
        Dim BusStartDate As String
        Dim datequery As String
        Dim ExtraCondition As String
        Dim TallyVchName As String
        rsTask.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        i = 1
        ExtraCondition = ""
        If SelectedOnly = "" Then
            SelectedOnly = "-1"
        End If
        ' Only the list's numeric parts reach the SQL, because ToVchCodeList drops everything
        ' else.
        If SelectedOnly <> "-1" Then
            ExtraCondition = " and VchCode In (" & ToVchCodeList(SelectedOnly) & ")"
        End If
        TallyVchName = GetVchType2Name(P_VchType)
        lblStatus.Text = "Please Wait While Checking  " & TallyVchName & " Voucher  ( Date -" & Datefilter & ")"
        lblVchDetails.Text = " "
        System.Windows.Forms.Application.DoEvents()
        datequery = ""
        BusStartDate = ""
        BusEndDate = ""
        BusStartDate = GetDateQryStrDollar(Datefilter)
        BusEndDate = GetDateQryStrDollar(Datefilter)

        ' When RadioButton2 is not checked, the same date range is added a second time, so either
        ' way the query keeps only vouchers dated exactly Datefilter.
        If RadioButton2.Checked = True Then
            datequery = ""
        Else
            datequery = " and Date>=" & BusStartDate & "   and Date<=" & BusEndDate
        End If

        Err.Clear()
        rs.Open("Select   * From Tran1  Where   VchSeriesCode In (" & SeriesCodeAllowed & ")    and    VchType=" & P_VchType & ExtraCondition & datequery & " and Date>=" & BusStartDate & "   and Date<=" & BusEndDate & "    Order By VchCode ", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        ' A query that fails to open goes into the run's log, not passed over as no vouchers.
        If Err.Number <> 0 Then
            SaveLog(TallyVchName, CDate(Datefilter), "", Err.Description)
            Exit Sub
        End If


        ' With no matching vouchers, nothing is written to the error log file and the progress bar
        ' is left unchanged.
        If rs.RecordCount = 0 Then
            Exit Sub
        End If

        SaveErrorToErrorLogFile("=======================================================", "", "", "", "")
        SaveErrorToErrorLogFile("Voucher", "Date  - " & Datefilter, TallyVchName, "Total Records", rs.RecordCount)

        Dim l_Vch_Type_name As String
        l_Vch_Type_name = GetVchType2Name(P_VchType)
        Do While rs.EOF = False

            ' QuitProcess is checked once per voucher, so a quit request stops the loop before the
            ' next record, not partway through saving one.
            If QuitProcess = True Then
                Exit Sub
            End If
            ' Math.Round rounds halves to even, so record 1 of 8 gives 12.5, which shows as 12,
            ' and record 3 of 8 gives 37.5, which shows as 38.
            ProgressBar1.Value = CInt(System.Math.Round(i / rs.RecordCount * 100))
            lblStatus.Text = "Please Wait While Saving " & P_VchName & " Voucher   (" & i & " Out Of " & rs.RecordCount & ")"
            lblVchDetails.Text = "VchNo :  " & rs.Fields("VchNo").Value.ToString().Trim() & "    ,   Date   : " & VB.Format(rs.Fields("Date").Value, "dd-MM-yyy")


            lblVchDetails.Tag = lblVchDetails.Text

            CurrentRunningPosition = i
            System.Windows.Forms.Application.DoEvents()
            ' Clearing Err just before the save means the check after the Select reports only this
            ' voucher's failure, and the loop then moves on to the next record.
            Err.Clear()

            ' Types that match no case, such as those that map to "Others", are counted and shown
            ' but not saved.
            Select Case P_VchType

                Case 2, 3, 4, 9, 10, 11, 12, 13, 26, 27
                    SaveInventoryVoucher(rs, l_Vch_Type_name)
                Case 5, 8 'Stock Transfer  Stock Journal
                    SaveStockJournalVoucher(rs, l_Vch_Type_name)
                Case 6 ' Production
                    SaveProductionVoucher(rs, l_Vch_Type_name)
                Case 14, 15, 16, 17, 18, 19
                    SaveAccountingVoucher(rs, l_Vch_Type_name)
            End Select

            If Err.Number <> 0 Then SaveTextFile("Error", "Saving Error " & Err.Description)
            i = i + 1

            rs.MoveNext()
        Loop
    End Sub

    ''' <summary>
    ''' Keeps only parts that parse as whole numbers, so " 12, abc,7" becomes "12,7". If nothing
    ''' parses, it returns "-1", which keeps the IN clause valid.
    ''' </summary>
    Private Function ToVchCodeList(ByVal P_Codes As String) As String
        Dim l_Codes As New System.Collections.Generic.List(Of String)
        For Each l_Part As String In P_Codes.Split(","c)
            Dim l_Code As Long
            If Long.TryParse(l_Part.Trim(), l_Code) Then
                l_Codes.Add(l_Code.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End If
        Next
        If l_Codes.Count = 0 Then
            l_Codes.Add("-1")
        End If
        Return String.Join(",", l_Codes)
    End Function

    ''' <summary>
    ''' Appends one line to P_FileName plus ".txt" in the application folder, and creates the file
    ''' if it does not exist.
    ''' </summary>
    Private Sub SaveTextFile(ByVal P_FileName, ByVal P_Text)
        On Error Resume Next
        Dim oTS As System.IO.StreamWriter
        oTS = My.Computer.FileSystem.OpenTextFileWriter(My.Application.Info.DirectoryPath & "\" & P_FileName & ".txt", True)

        oTS.WriteLine(P_Text)
        oTS.Close()
        oTS = Nothing
    End Sub
End Class
