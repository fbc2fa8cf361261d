Partial Public Class FrmImportMasters
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes one TALLYMESSAGE with a Sales voucher for each sale (VchType 9) dated within the
    ''' inventory start and end dates to fileNumber2, which XML_Inv_Start has opened: the party
    ''' ledger with its bill allocations, the tax and bill sundry ledgers, then the stock entries.
    ''' The party is debited, so its amount is negative; the rest are credits unless negative.
    ''' </summary>
    Private Function XML_Inv_Sale(ByVal V_Path As String)
        On Error Resume Next
        Dim Rst, Rst1 As ADODB.Recordset
        Dim I As Long
        Dim P_ID As Long
        Dim V_State, V_Sales As String

        VchStartDate = CDate(txtStartDateInv.Text)
        VchEndDate = CDate(txtEndDateInv.Text)
        ProgressBar1.Visible = True
        Rst = V_Query("Select * From Tran1 Where VchType = 9 and Date >= ? and Date <= ? Order By VchNo, VchCode", VchStartDate, VchEndDate)
        I = 1
        Do While Not Rst.EOF
            lblStatus.Text = "Please Wait Import Sale  " & Rst("VchNo").Value & " Voucher   (" & I & " Out Of " & Rst.RecordCount & ")"
            ProgressBar1.Value = I / Rst.RecordCount * 100
            Application.DoEvents()
            I = I + 1
            P_ID = Rst("VchCode").Value
            CTN_Name = V_CleanName(V_MSCode_Name(Rst("V1").Value))
            CTN_Series = V_CleanName(V_MSCode_Name(Rst("SeriesCode").Value))
            V_Sales = V_CleanName(V_MSCode_Name(Rst("CM6").Value))
            ' The state is the master named by V10 of the party's master row.
            Rst1 = V_Query("Select V10 From Master1 Where Code = ?", Rst("V1").Value)
            V_State = V_StateName(V_MSCode_Name(Rst1("V10").Value))

            Print(fileNumber2, "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">")
            Print(fileNumber2, "<VOUCHER REMOTEID=""de623080-fc75-4b74-905f-88845fe78909-0" & Format(Rst("Date").Value, "yyyyMMdd") & P_ID & """ VCHKEY=""de623080-fc75-4b74-905f-88845fe78909-0000a301:00000018"" VCHTYPE=""Sales"" ACTION=""Create"" OBJVIEW=""Invoice Voucher View"">")
            Print(fileNumber2, "<DATE>" & Format(Rst("Date").Value, "yyyyMMdd") & "</DATE>")
            Print(fileNumber2, "<GUID>de623080-fc75-4b74-905f-88845fe78909-0" & Format(Rst("Date").Value, "yyyyMMdd") & P_ID & "</GUID>")
            Print(fileNumber2, "<STATENAME>" & V_State & "</STATENAME>")
            Print(fileNumber2, "<NARRATION>Being Bill No." & LTrim(Rst("VchNo").Value) & "</NARRATION>")
            Print(fileNumber2, "<PARTYNAME>" & CTN_Name & "</PARTYNAME>")
            Print(fileNumber2, "<VOUCHERTYPENAME>" & CTN_Series & "</VOUCHERTYPENAME>")
            Print(fileNumber2, "<VOUCHERNUMBER>" & LTrim(Rst("VchNo").Value) & "</VOUCHERNUMBER>")
            Print(fileNumber2, "<REFERENCE>" & LTrim(Rst("VchNo").Value) & "</REFERENCE>")
            Print(fileNumber2, "<PARTYLEDGERNAME>" & CTN_Name & "</PARTYLEDGERNAME>")
            Print(fileNumber2, "<BASICBASEPARTYNAME>" & CTN_Name & "</BASICBASEPARTYNAME>")
            Print(fileNumber2, "<PERSISTEDVIEW>Invoice Voucher View</PERSISTEDVIEW>")
            Print(fileNumber2, "<PLACEOFSUPPLY>" & V_State & "</PLACEOFSUPPLY>")
            Print(fileNumber2, "<BASICBUYERNAME>" & CTN_Name & "</BASICBUYERNAME>")
            Print(fileNumber2, "<EFFECTIVEDATE>" & Format(Rst("Date").Value, "yyyyMMdd") & "</EFFECTIVEDATE>")
            Print(fileNumber2, "<ISINVOICE>Yes</ISINVOICE>")

            Print(fileNumber2, "<LEDGERENTRIES.LIST>")
            Print(fileNumber2, "<LEDGERNAME>" & CTN_Name & "</LEDGERNAME>")
            Print(fileNumber2, "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>")
            Print(fileNumber2, "<ISPARTYLEDGER>Yes</ISPARTYLEDGER>")
            Print(fileNumber2, "<AMOUNT>" & Rst("Amount").Value * -1 & "</AMOUNT>")
            ' Bill references keep their stored sign, a debit being negative as on the party line.
            Rst1 = V_Query("Select * From MasterOpening Where MasterType = 0 and VchCode = ? and ItemSrNo = 0 Order By SrNo", P_ID)
            Do While Not Rst1.EOF
                Print(fileNumber2, "<BILLALLOCATIONS.LIST>")
                Print(fileNumber2, "<NAME>" & Trim(Rst1("RefNo").Value) & "</NAME>")
                If Rst1("Method").Value = "New Ref." Or Rst1("Method").Value = "Advance" Then Print(fileNumber2, "<BILLTYPE>New Ref</BILLTYPE>")
                If Rst1("Method").Value = "Adj. Ref." Then Print(fileNumber2, "<BILLTYPE>Agst Ref</BILLTYPE>")
                Print(fileNumber2, "<AMOUNT>" & Rst1("Amount").Value & "</AMOUNT>")
                Print(fileNumber2, "</BILLALLOCATIONS.LIST>")
                Rst1.MoveNext()
            Loop
            Print(fileNumber2, "</LEDGERENTRIES.LIST>")

            ' Tax ledgers are the voucher's RecType 5 account rows.
            Rst1 = V_Query("Select * From Tran2 Where TranType = 0 and RecType = 5 and VchCode = ? Order By SrNo", P_ID)
            Do While Not Rst1.EOF
                XML_LedgerEntry(Rst1("MasterCode1").Value, Rst1("Value1").Value)
                Rst1.MoveNext()
            Loop
            ' Bill sundries go to the sale account of their master (CM1); one whose master has V1 = 1
            ' takes its amount off the bill.
            Rst1 = V_Query("Select Tran2.V3, Master1.CM1, Master1.V1 From Tran2, Master1 Where Master1.Code = Tran2.MasterCode1 and Tran2.TranType = 2 and Tran2.V26 <> 0 and Tran2.VchCode = ? Order By Tran2.SrNo", P_ID)
            Do While Not Rst1.EOF
                XML_LedgerEntry(Rst1("CM1").Value, Rst1("V3").Value * IIf(Rst1("V1").Value = 1, -1, 1))
                Rst1.MoveNext()
            Loop

            ' Stock lines are the TranType 1 rows: V1 the quantity, V2 the rate, V3 the amount.
            Rst1 = V_Query("Select * From Tran2 Where TranType = 1 and VchCode = ? Order By SrNo", P_ID)
            Do While Not Rst1.EOF
                CTN_Name2 = V_CleanName(V_MSCode_Name(Rst1("V137").Value))
                Print(fileNumber2, "<ALLINVENTORYENTRIES.LIST>")
                Print(fileNumber2, "<STOCKITEMNAME>" & V_CleanName(V_MSCode_Name(Rst1("MasterCode1").Value)) & "</STOCKITEMNAME>")
                Print(fileNumber2, "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>")
                Print(fileNumber2, "<RATE>" & Rst1("V2").Value & "/" & CTN_Name2 & "</RATE>")
                Print(fileNumber2, "<AMOUNT>" & Rst1("V3").Value & "</AMOUNT>")
                Print(fileNumber2, "<ACTUALQTY> " & Rst1("V1").Value & " " & CTN_Name2 & "</ACTUALQTY>")
                Print(fileNumber2, "<BILLEDQTY> " & Rst1("V1").Value & " " & CTN_Name2 & "</BILLEDQTY>")
                Print(fileNumber2, "<BATCHALLOCATIONS.LIST>")
                Print(fileNumber2, "<GODOWNNAME>Main Location</GODOWNNAME>")
                Print(fileNumber2, "<BATCHNAME>Primary Batch</BATCHNAME>")
                Print(fileNumber2, "<AMOUNT>" & Rst1("V3").Value & "</AMOUNT>")
                Print(fileNumber2, "<ACTUALQTY> " & Rst1("V1").Value & " " & CTN_Name2 & "</ACTUALQTY>")
                Print(fileNumber2, "<BILLEDQTY> " & Rst1("V1").Value & " " & CTN_Name2 & "</BILLEDQTY>")
                Print(fileNumber2, "</BATCHALLOCATIONS.LIST>")
                Print(fileNumber2, "<ACCOUNTINGALLOCATIONS.LIST>")
                Print(fileNumber2, "<LEDGERNAME>" & V_Sales & "</LEDGERNAME>")
                Print(fileNumber2, "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>")
                Print(fileNumber2, "<AMOUNT>" & Rst1("V3").Value & "</AMOUNT>")
                Print(fileNumber2, "</ACCOUNTINGALLOCATIONS.LIST>")
                Print(fileNumber2, "</ALLINVENTORYENTRIES.LIST>")
                Rst1.MoveNext()
            Loop

            Print(fileNumber2, "</VOUCHER>")
            Print(fileNumber2, "</TALLYMESSAGE>")
            Rst.MoveNext()
        Loop
    End Function

    ''' <summary>
    ''' Writes DayBook.xml in the envelope of XML_Inv_Start and XML_Inv_End: one VOUCHER for each
    ''' source voucher of each ticked accounting type dated within txtStartDate to txtEndDate, with a
    ''' ledger entry for each of its account rows (Tran2 RecType 1 and 5, the rows
    ''' SaveAccountingVoucher reads; the first is the party).
    ''' </summary>
    Private Function XML_AccVoucher(ByVal V_Path As String)
        On Error Resume Next
        Dim V_Boxes = {VPayment, VReceipt, VJournal, VContra, VADrNote, VACrNote, CheckSaleAcc, CheckPurcAcc, CheckSaleAccRtn, CheckPurchaseAccRtn}
        Dim V_Types = {19, 14, 16, 15, 17, 18, 9, 2, 3, 10}
        Dim V_Names = {"Payment", "Receipt", "Journal", "Contra", "Debit Note", "Credit Note", "Sales", "Purchase", "Credit Note", "Debit Note"}
        Dim Rst, Rst1 As ADODB.Recordset
        Dim i As Integer

        VchStartDate = CDate(txtStartDate.Text)
        VchEndDate = CDate(txtEndDate.Text)
        XML_Inv_Start(V_Path)
        For i = 0 To 9
            If V_Boxes(i).Checked = True Then
                Rst = V_Query("Select * From Tran1 Where VchType = ? and Date >= ? and Date <= ? Order By Date, VchCode", V_Types(i), VchStartDate, VchEndDate)
                Do While Not Rst.EOF
                    lblStatus.Text = "Please Wait Export " & V_Names(i) & " Voucher  " & Rst("VchNo").Value
                    Application.DoEvents()
                    Rst1 = V_Query("Select * From Tran2 Where RecType In (1,5) and VchCode = ? Order By SrNo", Rst("VchCode").Value)
                    Print(fileNumber2, "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">")
                    Print(fileNumber2, "<VOUCHER REMOTEID=""de623080-fc75-4b74-905f-88845fe78909-0" & Format(Rst("Date").Value, "yyyyMMdd") & Rst("VchCode").Value & """ VCHTYPE=""" & V_Names(i) & """ ACTION=""Create"">")
                    Print(fileNumber2, "<DATE>" & Format(Rst("Date").Value, "yyyyMMdd") & "</DATE>")
                    Print(fileNumber2, "<GUID>de623080-fc75-4b74-905f-88845fe78909-0" & Format(Rst("Date").Value, "yyyyMMdd") & Rst("VchCode").Value & "</GUID>")
                    Print(fileNumber2, "<NARRATION>" & V_CleanName(Rst("Narration1").Value) & "</NARRATION>")
                    Print(fileNumber2, "<VOUCHERTYPENAME>" & V_Names(i) & "</VOUCHERTYPENAME>")
                    Print(fileNumber2, "<VOUCHERNUMBER>" & Trim(Rst("VchNo").Value) & "</VOUCHERNUMBER>")
                    Print(fileNumber2, "<PARTYLEDGERNAME>" & V_CleanName(V_MSCode_Name(Rst1("MasterCode1").Value)) & "</PARTYLEDGERNAME>")
                    Print(fileNumber2, "<EFFECTIVEDATE>" & Format(Rst("Date").Value, "yyyyMMdd") & "</EFFECTIVEDATE>")
                    Do While Not Rst1.EOF
                        XML_LedgerEntry(Rst1("MasterCode1").Value, Rst1("Value1").Value)
                        Rst1.MoveNext()
                    Loop
                    Print(fileNumber2, "</VOUCHER>")
                    Print(fileNumber2, "</TALLYMESSAGE>")
                    Rst.MoveNext()
                Loop
            End If
        Next
        XML_Inv_End(V_Path)
    End Function

    ''' <summary>
    ''' Writes a ledger entry for the account with code P_Code, marked as the voucher writers mark
    ''' them: a negative amount is a debit (deemed positive), any other a credit.
    ''' </summary>
    Private Sub XML_LedgerEntry(ByVal P_Code As Object, ByVal P_Amount As Double)
        Print(fileNumber2, "<LEDGERENTRIES.LIST>")
        Print(fileNumber2, "<LEDGERNAME>" & V_CleanName(V_MSCode_Name(P_Code)) & "</LEDGERNAME>")
        Print(fileNumber2, "<ISDEEMEDPOSITIVE>" & IIf(P_Amount < 0, "Yes", "No") & "</ISDEEMEDPOSITIVE>")
        Print(fileNumber2, "<AMOUNT>" & P_Amount & "</AMOUNT>")
        Print(fileNumber2, "</LEDGERENTRIES.LIST>")
    End Sub
End Class
