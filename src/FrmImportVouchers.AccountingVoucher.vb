' Imports one accounting voucher from the source database reached through BusyConn and saves it
' through AccountingVoucherUDT.SetAccvchDetails. The header is built from the current row of RS
' and its VchOtherInfo row, and checked against Tran1 for an earlier import with the same external
' id. Body rows are then read from Tran2 and bill references from Tran3, and one GST detail
' section is filled from VchGSTSumItemWise or GSTInfo, chosen by voucher type or by the GstNature
' string. All of this goes into a single udtAccountingVch structure that is saved in one call,
' after which the source row is marked. Validation failures jump to the Err_ label and exceptions
' go to the Catch, both logging through SaveErrorToErrorLogFile, SaveTextFile and SaveLog, while
' the Finally block closes every recordset it opened.
Option Strict Off
Option Explicit On
Imports DEN21
Imports DEN21.AccountingVoucherUDT
Imports ADODB
Partial Public Class FrmImportVouchers
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds and saves one voucher from the source row at RS's current position; P_VchName is used
    ''' only as the label passed to SaveLog. Nothing is returned, so a save, a skipped duplicate, a
    ''' validation failure and an exception can be told apart only by what is written to the logs.
    ''' Validation failures set Err and jump to Err_, which runs after the Finally block has already
    ''' closed the recordsets.
    ''' </summary>
    Private Sub SaveAccountingVoucher(ByVal RS As ADODB.Recordset, ByVal P_VchName As String)
        ' Every part of the voucher is gathered into this one structure: header fields first, then
        ' the arrays for body rows, bill references and GST details. It is handed whole to
        ' SetAccvchDetails at SaveVoucher. Its array fields stay Nothing until a section below
        ' ReDims them, so a voucher with no kept Tran3 rows or no GST rows leaves those arrays
        ' unset.
        Dim BusyAccVchDetails As AccountingVoucherUDT.udtAccountingVch
        Dim AccVchType As Integer
        ' Used only at SaveVoucher, where it receives the finished structure.
        Dim ACC As New AccountingVoucherUDT
        ' Carries the message to the Err_ block. Inside this method the name Err means this
        ' string, so the Visual Basic Err object cannot be reached here.
        Dim Err As String = ""

        Dim BusyVchSName As String
        Dim BusyVchCode As Long
        Dim DrCrSide As String
        Dim k As Integer
        ' j is reused: it first indexes body rows, then it is reset to index the rows of whichever
        ' GST section runs.
        Dim j As Integer
        ' Counts only the bill references kept, so it can end smaller than the number of Tran3
        ' rows read.
        Dim L As Integer
        Dim TargetRS As ADODB.Recordset
        Dim RS4 As ADODB.Recordset
        Dim busyrefrs As ADODB.Recordset
        Dim RS6 As ADODB.Recordset
        ' One recordset object shared by the GST sections below, each of which calls Open on it.
        Dim RS7 As ADODB.Recordset
        Dim TargetVchCode As Long
        Dim ExtVchId As String
        Dim TranType As String
        Dim i As Integer
        Dim BusyrsEachMaster As ADODB.Recordset
        Dim BusyAmount1 As Double

        Try
            ExtVchId = ""

            ' The external id is ExternalVchId followed by the source VchType, VchNo and VchCode,
            ' each trimmed and joined with "/", so type 19, number A1 and code 250 give an id
            ' ending in "/19/A1/250". The id is stored on the voucher and is the key of the Tran1
            ' duplicate lookup below, so changing its format would stop earlier imports from being
            ' recognised.
            ExtVchId = ExternalVchId & "/" & RS.Fields("VchType").Value.ToString.Trim & "/" & RS.Fields("VchNo").Value.ToString.Trim & "/" & RS.Fields("VchCode").Value.ToString.Trim

            ' Resolves the source series code to its name, so the series can be matched by name in
            ' C_MS.MasterSeriesName2Code.
            BusyVchSName = BusyMasterCode2Name(RS.Fields("VchSeriesCode").Value.ToString)
            ' Drops the first two characters of the series name and keeps the rest, so "abMain"
            ' becomes "Main". A name shorter than two characters gives Right a negative length,
            ' which raises an exception that ends in the Catch.
            BusyVchSName = Microsoft.VisualBasic.Right(BusyVchSName, BusyVchSName.Length - 2)

            ' The source voucher type selects the series lookup, the GstNature default and whether
            ' the type 17/18 GST section runs.
            AccVchType = CInt(RS.Fields("VchType").Value.ToString)
            ' BusyVchCode holds the source VchCode, not the voucher number. It is the key for the
            ' Tran2 and VchGSTSumItemWise queries.
            BusyVchCode = CLng(RS.Fields("VchCode").Value.ToString)
            With BusyAccVchDetails
                ' New vouchers start with code 0; the duplicate check below may replace it with an
                ' existing code.
                .Vchcode = 0
                ' The target series is found by the trimmed name together with the voucher type,
                ' and the code found here is copied to every body row.
                .SeriesCode = C_MS.MasterSeriesName2Code(BusyVchSName, AccVchType)
                .VchType = AccVchType
                .VchDate = CDate(RS.Fields("Date").Value)
                .VchNo = RS.Fields("VchNo").Value.ToString.Trim
                ' Voucher numbers are right-aligned in a 20-character field, so "123" becomes 17
                ' spaces followed by "123". PadLeft never shortens, so a 25-character number stays
                ' 25 long, and the check below keeps only its first 20 characters.
                .VchNo = .VchNo.PadLeft(20, " "c)
                .ExternalVchId = ExtVchId
                If .VchNo.Length > 20 Then
                    .VchNo = Microsoft.VisualBasic.Left(.VchNo, 20)
                End If
            End With
            ' Type 15 starts with an empty GstNature and every other type with "Not Applicable".
            ' The GSTRecType checks below override either value when a code matches; a code that
            ' matches none keeps this default.
            If AccVchType <> 15 Then
                BusyAccVchDetails.GstNature = "Not Applicable"
            Else
                BusyAccVchDetails.GstNature = ""
            End If
            ' Each GSTRecType code maps to one nature string. These strings must match exactly the
            ' text the GST sections further down compare against, because those sections choose
            ' their work by string equality on GstNature.
            If RS.Fields("GSTRecType").Value = 1 Then
                BusyAccVchDetails.GstNature = "GST Payment to Government"
            End If
            If RS.Fields("GSTRecType").Value = 51 Then
                BusyAccVchDetails.GstNature = "Dr. Note Issued against Sale"
            End If
            If RS.Fields("GSTRecType").Value = 54 Then
                BusyAccVchDetails.GstNature = "Cr. Note Received against Purchase"
            End If
            If RS.Fields("GSTRecType").Value = 52 Then
                BusyAccVchDetails.GstNature = "Cr. Note Issued against Sale"
            End If
            If RS.Fields("GSTRecType").Value = 53 Then
                BusyAccVchDetails.GstNature = "Dr. Note Received against Purchase"
            End If
            If RS.Fields("GSTRecType").Value = 56 Then
                BusyAccVchDetails.GstNature = "Advance Receipt"
            End If
            If RS.Fields("GSTRecType").Value = 61 Then
                BusyAccVchDetails.GstNature = "Consolidated RCM Payable"
            End If
            If RS.Fields("GSTRecType").Value = 62 Then
                BusyAccVchDetails.GstNature = "RCM/Unreg. Expense"
            End If
            ' Code 63 also depends on the voucher type. Type 19 gets "Registered Expense(B2B)"
            ' without a space, type 16 gets the spaced form, and any other type keeps the default.
            ' The B2B section below accepts both spellings.
            If RS.Fields("GSTRecType").Value = 63 And AccVchType = 19 Then
                BusyAccVchDetails.GstNature = "Registered Expense(B2B)"
            End If
            If RS.Fields("GSTRecType").Value = 63 And AccVchType = 16 Then
                BusyAccVchDetails.GstNature = "Registered Expense (B2B)"
            End If
            If RS.Fields("GSTRecType").Value = 66 Then
                BusyAccVchDetails.GstNature = "Tax Paid Expense (B2C)"
            End If
            If RS.Fields("GSTRecType").Value = 65 Then
                BusyAccVchDetails.GstNature = "Exempt Expense"
            End If
            If RS.Fields("GSTRecType").Value = 70 Then
                BusyAccVchDetails.GstNature = "Composition Expense"
            End If

            RS4 = New ADODB.Recordset

            i = 0
            RS4.CursorLocation = CursorLocationEnum.adUseClient
            ' Reads the other-info row for the same VchCode, which supplies the free fields and
            ' the two narrations.
            RS4.Open("Select * From VchOtherInfo  Where VchCode=" & RS.Fields("VchCode").Value.ToString, BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
            ' OFld gets 21 slots, indexes 0 to 20. The loop below fills 0 to 19 from columns OF1
            ' to OF20, so index i holds column OF(i+1) and slot 20 keeps its default.
            ReDim BusyAccVchDetails.OFld(20)
            BusyAccVchDetails.Narr1 = ""
            BusyAccVchDetails.Narr2 = ""

            ' With no other-info row, the free fields keep their defaults and both narrations stay
            ' empty. With one or more rows, only the first row is read.
            If RS4.RecordCount > 0 Then
                For i = 0 To 19
                    BusyAccVchDetails.OFld(i) = RS4.Fields("OF" & i + 1).Value
                Next
                ' Each narration is cut to its first 80 characters.
                BusyAccVchDetails.Narr1 = Microsoft.VisualBasic.Left(RS4.Fields("Narration1").Value.ToString, 80)
                BusyAccVchDetails.Narr2 = Microsoft.VisualBasic.Left(RS4.Fields("Narration2").Value.ToString, 80)
            End If

            TargetRS = New ADODB.Recordset
            TargetVchCode = 0
            TargetRS.CursorLocation = CursorLocationEnum.adUseClient
            ' Apostrophes in the id are doubled so the value stays inside the SQL string literal.
            ' The lookup runs through C_EQ against Tran1, where earlier imports stored their
            ' ExternalVchId.
            TargetRS = C_EQ.RunSqlQueryReturn("Select VchCode,VchNo,AutoVchNo From Tran1  Where  Len(ExternalVchId)>0 and  ExternalVchId ='" & Replace(ExtVchId, "'", "''") & "'  ", 1)

            ' A match means this voucher was imported before. With RadioButton2 checked, the
            ' voucher is skipped and a "Voucher Already Exist" line goes to the Progress file.
            ' Otherwise the existing VchCode, VchNo and AutoVchNo replace the new values, so the
            ' details passed to SetAccvchDetails carry the existing record's code instead of 0.
            If TargetRS.RecordCount > 0 Then
                TargetVchCode = TargetRS.Fields("VchCode").Value
                If RadioButton2.Checked = True Then
                    SaveTextFile("Progress", vbNewLine & Now & vbTab & "Voucher Already Exist " & vbTab & "VchNo " & BusyAccVchDetails.VchNo & vbTab & "Date " & CStr(BusyAccVchDetails.VchDate))
                    ' Exit Sub still runs the Finally block; recordsets not created yet are
                    ' Nothing there and are passed over.
                    Exit Sub
                Else
                    BusyAccVchDetails.Vchcode = TargetVchCode
                    ' The stored number is trimmed, right-aligned to 20 characters and cut to 20,
                    ' the same shape a new number gets above.
                    BusyAccVchDetails.VchNo = Microsoft.VisualBasic.Left(TargetRS.Fields("VchNo").Value.ToString.Trim.PadLeft(20), 20)
                    BusyAccVchDetails.AutoVchNo = CLng(TargetRS.Fields("AutoVchNo").Value.ToString)
                End If
            End If

            TranType = "Regular"
            ' Val gives 0 for an empty or non-numeric TranType, so such rows count as Regular; any
            ' other number makes the voucher PDC.
            If Val(RS.Fields("TranType").Value.ToString) = 0 Then
                TranType = "Regular"
            Else
                TranType = "PDC"
            End If

            ' A Regular voucher uses its own date as PDCDate with PDCType 0. A PDC voucher uses
            ' StockUpdationDate with PDCType 1. The TranType text is also copied onto every body
            ' row.
            If TranType = "Regular" Then
                BusyAccVchDetails.PDCDate = CDate(RS.Fields("Date").Value)
                BusyAccVchDetails.PDCType = 0
            Else
                BusyAccVchDetails.PDCDate = CDate(RS.Fields("StockUpdationDate").Value)
                BusyAccVchDetails.PDCType = 1
            End If

            ' NepaliFY is built from the company's financial-year start. Because + binds tighter
            ' than &, a start year Y gives "Y-" followed by the sum Y+1, not Y with a "1"
            ' appended.
            BusyAccVchDetails.NepaliDate = SetRomanDate_2_NepaliDate(RS.Fields("Date").Value)
            BusyAccVchDetails.NepaliFY = Year(CompInfo.FYBegin) & "-" & Year(CompInfo.FYBegin) + 1

            ' The header amount is the base-currency amount; bill references below divide by
            ' CurrencyRate instead.
            BusyAccVchDetails.VchAmt = CDbl(RS.Fields("VchAmtBaseCur").Value)

            ' These defaults stay in place when CM5 is not positive. The code and rate chosen here
            ' are copied to every body row and bill reference.
            BusyAccVchDetails.CurrencyCode = 1391 'If Dollar
            BusyAccVchDetails.CurrencyRate = 1 ' if Dollar

            ' A positive CM5 names a currency master in the source, which is matched by name in
            ' the target, and the rate is read from CurConRate. A name with no target master gives
            ' code 0, which stops the import through Err_ before any body row is read.
            If Val(RS.Fields("CM5").Value.ToString) > 0 Then
                BusyAccVchDetails.CurrencyCode = C_MS.MasterName2Code(BusyMasterCode2Name(RS.Fields("CM5").Value.ToString), enm_Masters.Currency, 0)
                BusyAccVchDetails.CurrencyRate = CDbl(RS.Fields("CurConRate").Value.ToString)
                If BusyAccVchDetails.CurrencyCode = 0 Then
                    Err = "Currency Master Not Found  (Name : " & BusyMasterCode2Name(RS.Fields("CM5").Value.ToString) & ")"
                    GoTo Err_
                End If
            End If

            BusyrsEachMaster = New ADODB.Recordset
            BusyrsEachMaster.CursorLocation = CursorLocationEnum.adUseClient
            ' Body rows are the Tran2 rows with RecType 1 or 5 for this VchCode, in SrNo order, so
            ' body SrNo 1, 2, 3 follows the source order.
            BusyrsEachMaster.Open("Select * From Tran2 Where  RecType  In (1,5)  and  VchCode=" & BusyVchCode & "   Order By SrNo", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
            ' A voucher without such rows is not saved, and the message goes to Err_.
            If BusyrsEachMaster.RecordCount = 0 Then
                Err = "No Accounting Row Found"
                GoTo Err_
            End If
            ' The header party is the MasterCode1 of the first body row, because the recordset is
            ' still on its first record here. It is converted through CreateMasterAuto, as every
            ' master code in this method is.
            BusyAccVchDetails.PartyCode = CreateMasterAuto(BusyrsEachMaster.Fields("MasterCode1").Value.ToString, enm_Masters.Party)
            k = 0
            j = 0
            DrCrSide = ""
            ' Each Tran2 row becomes one body row at index j with SrNo j+1.
            Do While Not BusyrsEachMaster.EOF
                ' ReDim Preserve to j+1 keeps the rows already filled and always leaves one
                ' default element past the last filled row.
                ReDim Preserve BusyAccVchDetails.UdtTranBodyDetails(j + 1)
                ' The side follows the sign of Value1: negative is debit, and zero or positive is
                ' credit.
                If BusyrsEachMaster.Fields("Value1").Value < 0 Then
                    DrCrSide = "D"
                Else
                    DrCrSide = "C"
                End If
                k = j
                BusyAccVchDetails.UdtTranBodyDetails(j).SrNo = j + 1
                BusyAccVchDetails.UdtTranBodyDetails(j).SeriesCode = BusyAccVchDetails.SeriesCode
                ' MasterDrCr2Code turns the "D" or "C" letter into the code stored on the row.
                BusyAccVchDetails.UdtTranBodyDetails(j).DC_Nature = MasterDrCr2Code(DrCrSide)
                BusyAccVchDetails.UdtTranBodyDetails(j).VchType = BusyAccVchDetails.VchType
                BusyAccVchDetails.UdtTranBodyDetails(j).VchDate = BusyAccVchDetails.VchDate
                ' This is 0 for a new voucher or the existing code found by the duplicate check.
                BusyAccVchDetails.UdtTranBodyDetails(j).vchcode = BusyAccVchDetails.Vchcode
                BusyAccVchDetails.UdtTranBodyDetails(j).VchNo = BusyAccVchDetails.VchNo
                BusyAccVchDetails.UdtTranBodyDetails(j).Mastercode1 = CreateMasterAuto(BusyrsEachMaster.Fields("MasterCode1").Value.ToString, enm_Masters.Party)
                BusyAccVchDetails.UdtTranBodyDetails(j).Narration = BusyrsEachMaster.Fields("ShortNar").Value.ToString
                BusyAccVchDetails.UdtTranBodyDetails(j).TransactionType = TranType

                BusyAmount1 = BusyrsEachMaster.Fields("Value1").Value.ToString
                ' The amount comes from Value2 when it is non-zero and from Value1 otherwise, but
                ' the side was already chosen from Value1's sign.
                If CDbl(BusyrsEachMaster.Fields("Value2").Value.ToString) = 0 Then
                    BusyAmount1 = CDbl(BusyrsEachMaster.Fields("Value1").Value.ToString)
                Else
                    BusyAmount1 = CDbl(BusyrsEachMaster.Fields("Value2").Value.ToString)
                End If

                ' A debit row stores the negated amount as DebitAmt, while Amount keeps its sign.
                ' For example, Value1 = -500 with Value2 = 0 gives side D, DebitAmt 500, CreditAmt
                ' 0 and Amount -500. Value1 = 300 gives side C, CreditAmt 300 and Amount 300. With
                ' Value1 = -500 and Value2 = -20, DebitAmt is 20.
                If DrCrSide = "D" Then
                    BusyAccVchDetails.UdtTranBodyDetails(j).DebitAmt = BusyAmount1 * -1
                    BusyAccVchDetails.UdtTranBodyDetails(j).CreditAmt = 0
                    BusyAccVchDetails.UdtTranBodyDetails(j).Amount = BusyAmount1
                ElseIf DrCrSide = "C" Then
                    BusyAccVchDetails.UdtTranBodyDetails(j).DebitAmt = 0
                    BusyAccVchDetails.UdtTranBodyDetails(j).CreditAmt = BusyAmount1
                    BusyAccVchDetails.UdtTranBodyDetails(j).Amount = BusyAmount1
                End If

                ' The instrument type comes from I2 through GetInstNo, and the instrument number
                ' from C2.
                BusyAccVchDetails.UdtTranBodyDetails(j).InstType = GetInstNo(CInt(BusyrsEachMaster.Fields("I2").Value))
                BusyAccVchDetails.UdtTranBodyDetails(j).InstNo = BusyrsEachMaster.Fields("C2").Value.ToString

                ' Every body row repeats the header currency code and rate.
                BusyAccVchDetails.UdtTranBodyDetails(j).CurrencyCode = BusyAccVchDetails.CurrencyCode
                BusyAccVchDetails.UdtTranBodyDetails(j).CurrencyRate = BusyAccVchDetails.CurrencyRate

                ' Salesman fields are zeroed on body rows; only bill references below may carry a
                ' salesman.
                BusyAccVchDetails.UdtTranBodyDetails(j).Saleman1 = 0
                BusyAccVchDetails.UdtTranBodyDetails(j).Saleman2 = 0
                BusyAccVchDetails.UdtTranBodyDetails(j).Saleman3 = 0

                BusyAccVchDetails.UdtTranBodyDetails(j).SalemanMode1 = 0
                BusyAccVchDetails.UdtTranBodyDetails(j).SalemanMode2 = 0
                BusyAccVchDetails.UdtTranBodyDetails(j).SalemanMode3 = 0

                BusyAccVchDetails.UdtTranBodyDetails(j).SalemanPer1 = 0
                BusyAccVchDetails.UdtTranBodyDetails(j).SalemanPer2 = 0
                BusyAccVchDetails.UdtTranBodyDetails(j).SalemanPer3 = 0

                BusyAccVchDetails.UdtTranBodyDetails(j).SalemanAmt1 = 0
                BusyAccVchDetails.UdtTranBodyDetails(j).SalemanAmt2 = 0
                BusyAccVchDetails.UdtTranBodyDetails(j).SalemanAmt3 = 0

                BusyAccVchDetails.UdtTranBodyDetails(j).SpcSalemanApplied1 = False
                BusyAccVchDetails.UdtTranBodyDetails(j).SpcSalemanApplied2 = False
                BusyAccVchDetails.UdtTranBodyDetails(j).SpcSalemanApplied3 = False

                ' Body rows repeat the header's Nepali date and FY string.
                BusyAccVchDetails.UdtTranBodyDetails(j).NepaliDate = BusyAccVchDetails.NepaliDate
                BusyAccVchDetails.UdtTranBodyDetails(j).NepaliFY = BusyAccVchDetails.NepaliFY

                j = j + 1
                BusyrsEachMaster.MoveNext()
            Loop

            'Party Bill Adjustment
            RS6 = New ADODB.Recordset
            L = 0
            RS6.CursorLocation = CursorLocationEnum.adUseClient
            ' Bill references are the Tran3 rows with RecType 1 for this VchCode, ordered by
            ' MasterCode1, ItemSrNo and SrNo. The subquery adds the first CM3 found on the Master1
            ' row of each MasterCode1 as BrkCode, which later becomes SaleMan1.
            RS6.Open("Select *,(Select Top 1 Master1.CM3 From Master1 Where Master1.Code=Tran3.MasterCode1) as BrkCode From Tran3 Where RecType=1  and   VchCode=" & RS.Fields("VchCode").Value.ToString & "     Order BY MasterCode1,ItemSrNo,SrNo   ", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
            Dim ChkParty As Long
            Do While Not RS6.EOF
                ' Each row's master is converted once and kept in ChkParty, which serves both the
                ' group test and the reference's MasterCode.
                ChkParty = CreateMasterAuto(RS6.Fields("MasterCode1").Value.ToString, enm_Masters.Party)

                ' Rows whose master's parent group does not pass IsDebtorCreditor are dropped
                ' without any log entry.
                If IsDebtorCreditor(C_MS.MasterCode2ParGrpCode(ChkParty)) = False Then
                    'IF NOT DEBTOR- CREDITOR UNDER GROUP THEN SKIP
                Else
                    ' As with body rows, the array always keeps one default element past the last
                    ' reference filled.
                    ReDim Preserve BusyAccVchDetails.udtMasterOpnDetails(L + 1)
                    ' AccountRow links the reference to a body row through ItemSrNo.
                    BusyAccVchDetails.udtMasterOpnDetails(L).AccountRow = CInt(RS6.Fields("ItemSrNo").Value.ToString)
                    BusyAccVchDetails.udtMasterOpnDetails(L).SrNo = CInt(RS6.Fields("SrNo").Value.ToString)
                    ' When ItemSrNo is 0, the link falls back to the SrNo of a Tran2 row with
                    ' RecType 1 or 5 for the same master in this voucher. If there are several,
                    ' the first one returned wins; if there are none, AccountRow stays 0.
                    If BusyAccVchDetails.udtMasterOpnDetails(L).AccountRow = 0 Then
                        busyrefrs = New ADODB.Recordset
                        If busyrefrs.State = ObjectStateEnum.adStateOpen Then
                            busyrefrs.Clone(LockTypeEnum.adLockUnspecified)
                        End If

                        busyrefrs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                        ' busyrefrs is created fresh for each such row and closed right after this
                        ' single read.
                        busyrefrs.Open("Select SrNo From Tran2 Where RecType IN (1,5)  and MasterCode1=" & RS6.Fields("MasterCode1").Value.ToString & " and   VchCode=" & RS.Fields("VchCode").Value.ToString & "      ", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                        If busyrefrs.RecordCount > 0 Then
                            BusyAccVchDetails.udtMasterOpnDetails(L).AccountRow = busyrefrs.Fields("SrNo").Value.ToString
                        End If
                        busyrefrs.Close()
                    End If

                    ' Method 1 gives "New Ref." and 2 gives "Adj. Ref.". Any other value,
                    ' including an empty one that Val reads as 0, gives "Append Ref.". RefCode is
                    ' 0 in every case.
                    If Val(RS6.Fields("Method").Value.ToString) = 1 Then
                        BusyAccVchDetails.udtMasterOpnDetails(L).Method = "New Ref."
                        BusyAccVchDetails.udtMasterOpnDetails(L).RefCode = 0
                    ElseIf Val(RS6.Fields("Method").Value.ToString) = 2 Then
                        BusyAccVchDetails.udtMasterOpnDetails(L).Method = "Adj. Ref."
                        BusyAccVchDetails.udtMasterOpnDetails(L).RefCode = 0
                    Else
                        BusyAccVchDetails.udtMasterOpnDetails(L).Method = "Append Ref."
                        BusyAccVchDetails.udtMasterOpnDetails(L).RefCode = 0
                    End If

                    BusyAccVchDetails.udtMasterOpnDetails(L).MasterCode = ChkParty
                    ' RefNo is the trimmed "No" column.
                    BusyAccVchDetails.udtMasterOpnDetails(L).RefNo = RS6.Fields("No").Value.ToString.Trim
                    BusyAccVchDetails.udtMasterOpnDetails(L).Dated = CDate(RS6.Fields("Date").Value)
                    ' The amount is Value1 negated and divided by CurrencyRate. Value1 = -1000
                    ' with rate 2 gives 500, a debit of 500. Value1 = 300 with rate 1 gives -300,
                    ' a credit of 300. A zero amount takes the credit branch with CreditAmt 0.
                    BusyAccVchDetails.udtMasterOpnDetails(L).Amount = (RS6.Fields("Value1").Value * -1) / BusyAccVchDetails.CurrencyRate

                    If BusyAccVchDetails.udtMasterOpnDetails(L).Amount > 0 Then
                        BusyAccVchDetails.udtMasterOpnDetails(L).DC_Nature = DrCr_Enum.Dr
                        BusyAccVchDetails.udtMasterOpnDetails(L).DebitAmt = BusyAccVchDetails.udtMasterOpnDetails(L).Amount
                    Else
                        BusyAccVchDetails.udtMasterOpnDetails(L).DC_Nature = DrCr_Enum.Cr
                        BusyAccVchDetails.udtMasterOpnDetails(L).CreditAmt = BusyAccVchDetails.udtMasterOpnDetails(L).Amount * -1
                    End If

                    ' OrgnalBillAmt is NewrefAmount made positive. When that is 0, it falls back
                    ' to whichever of DebitAmt or CreditAmt is positive. NewrefAmount -750 gives
                    ' 750; NewrefAmount 0 with DebitAmt 500 gives 500.
                    BusyAccVchDetails.udtMasterOpnDetails(L).OrgnalBillAmt = CDbl(RS6.Fields("NewrefAmount").Value)
                    If BusyAccVchDetails.udtMasterOpnDetails(L).OrgnalBillAmt < 0 Then BusyAccVchDetails.udtMasterOpnDetails(L).OrgnalBillAmt = BusyAccVchDetails.udtMasterOpnDetails(L).OrgnalBillAmt * -1
                    If BusyAccVchDetails.udtMasterOpnDetails(L).OrgnalBillAmt = 0 And BusyAccVchDetails.udtMasterOpnDetails(L).DebitAmt > 0 Then
                        BusyAccVchDetails.udtMasterOpnDetails(L).OrgnalBillAmt = BusyAccVchDetails.udtMasterOpnDetails(L).DebitAmt
                    End If

                    If BusyAccVchDetails.udtMasterOpnDetails(L).OrgnalBillAmt = 0 And BusyAccVchDetails.udtMasterOpnDetails(L).CreditAmt > 0 Then
                        BusyAccVchDetails.udtMasterOpnDetails(L).OrgnalBillAmt = BusyAccVchDetails.udtMasterOpnDetails(L).CreditAmt
                    End If

                    BusyAccVchDetails.udtMasterOpnDetails(L).DueDate = CDate(RS6.Fields("DueDate").Value)
                    BusyAccVchDetails.udtMasterOpnDetails(L).MultiCur = BusyAccVchDetails.CurrencyCode
                    ' Unlike Amount, MiltiCurrAmt is only negated, not divided by the rate.
                    ' DefaultAmtRS and DefCurrencyAmt keep Value1 with its source sign. With
                    ' Value1 = -1000 and rate 2, they hold 1000, -1000 and -1000 while Amount is
                    ' 500.
                    BusyAccVchDetails.udtMasterOpnDetails(L).MiltiCurrAmt = (RS6.Fields("Value1").Value * -1)
                    ' The reference group is looked up by the name "Default" once for each kept
                    ' row.
                    BusyAccVchDetails.udtMasterOpnDetails(L).RefGrp = C_MS.MasterName2Code("Default", enm_Masters.RefGroup, 0)
                    BusyAccVchDetails.udtMasterOpnDetails(L).Narration = RS6.Fields("Narration").Value
                    BusyAccVchDetails.udtMasterOpnDetails(L).MultiCurrSrno = 0
                    BusyAccVchDetails.udtMasterOpnDetails(L).DefaultAmtRS = RS6.Fields("Value1").Value
                    BusyAccVchDetails.udtMasterOpnDetails(L).CurrencyCode = BusyAccVchDetails.CurrencyCode
                    BusyAccVchDetails.udtMasterOpnDetails(L).CurrencyRate = BusyAccVchDetails.CurrencyRate
                    BusyAccVchDetails.udtMasterOpnDetails(L).DefCurrencyAmt = RS6.Fields("Value1").Value

                    ' BrkCode from the subquery becomes SaleMan1, and SaleManEnable1 is set only
                    ' when that code is positive. The other two salesman slots stay 0 and
                    ' disabled.
                    BusyAccVchDetails.udtMasterOpnDetails(L).SaleMan1 = CLng(RS6.Fields("BrkCode").Value)
                    BusyAccVchDetails.udtMasterOpnDetails(L).SaleMan2 = 0
                    BusyAccVchDetails.udtMasterOpnDetails(L).SaleMan3 = 0
                    BusyAccVchDetails.udtMasterOpnDetails(L).SaleManEnable1 = False
                    BusyAccVchDetails.udtMasterOpnDetails(L).SaleManEnable2 = False
                    BusyAccVchDetails.udtMasterOpnDetails(L).SaleManEnable3 = False
                    If BusyAccVchDetails.udtMasterOpnDetails(L).SaleMan1 > 0 Then BusyAccVchDetails.udtMasterOpnDetails(L).SaleManEnable1 = True

                    BusyAccVchDetails.udtMasterOpnDetails(L).NepaliDate = ""
                    BusyAccVchDetails.udtMasterOpnDetails(L).NepaliFY = ""

                    ' The Nepali date comes from the reference's own Date, not the voucher date.
                    ' The FY string is built as in the header, and RomanDated keeps the raw Date
                    ' value.
                    BusyAccVchDetails.udtMasterOpnDetails(L).NepaliDate = SetRomanDate_2_NepaliDate(CDate(RS6.Fields("Date").Value))
                    BusyAccVchDetails.udtMasterOpnDetails(L).NepaliFY = Year(CompInfo.FYBegin) & "-" & Year(CompInfo.FYBegin) + 1
                    BusyAccVchDetails.udtMasterOpnDetails(L).RomanDated = RS6.Fields("Date").Value
                    L = L + 1
                End If
                ' MoveNext runs for skipped and kept rows alike.
                RS6.MoveNext()
            Loop

            ' RS7 is created before the GST sections so the Finally block can test it even when no
            ' section opens it.
            RS7 = New ADODB.Recordset
            RS7.CursorLocation = CursorLocationEnum.adUseClient
            'HSN Amount Details
            If AccVchType = 17 Or AccVchType = 18 Then
                ' Types 17 and 18 read VchGSTSumItemWise item rows into udtAdvReceiptDetails. With
                ' no rows, GoTo SaveVoucher jumps past every later GST section, not only this one.
                RS7.Open("Select   * From  VchGSTSumItemWise  Where VchCode=" & BusyVchCode & "   Order By ItemSrNo", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                If RS7.RecordCount = 0 Then GoTo SaveVoucher
                ' j is reset here because it still holds the body-row count.
                j = 0
                Do While Not RS7.EOF
                    ReDim Preserve BusyAccVchDetails.udtAdvReceiptDetails(j + 1)
                    BusyAccVchDetails.udtAdvReceiptDetails(j).SrNo = j + 1
                    ' The party and party state are converted through CreateMasterAuto, and
                    ' StateCode repeats the party state.
                    BusyAccVchDetails.udtAdvReceiptDetails(j).PartyCode = CreateMasterAuto(RS7.Fields("PartyCode").Value, enm_Masters.Party)
                    BusyAccVchDetails.udtAdvReceiptDetails(j).PartyStateCode = CreateMasterAuto(RS7.Fields("PartyStateCode").Value, enm_Masters.OtherState)
                    BusyAccVchDetails.udtAdvReceiptDetails(j).StateCode = BusyAccVchDetails.udtAdvReceiptDetails(j).PartyStateCode
                    BusyAccVchDetails.udtAdvReceiptDetails(j).LocalInterstate = RS7.Fields("LocType").Value
                    BusyAccVchDetails.udtAdvReceiptDetails(j).RefNo = RS7.Fields("OrgVchNo").Value
                    BusyAccVchDetails.udtAdvReceiptDetails(j).Dated = ConvertStrToDate(RS7.Fields("OrgVchDate").Value)
                    ' AdvAmt is the taxable amount here, and the TaxAmt field further down also
                    ' receives TaxableAmt rather than a tax amount.
                    BusyAccVchDetails.udtAdvReceiptDetails(j).AdvAmt = RS7.Fields("TaxableAmt").Value
                    ' TaxRate is the sum of both rate columns. LocType 0 splits it into CGST from
                    ' TaxRate and TaxAmt and SGST from TaxRate1 and TaxAmt1; any other LocType
                    ' puts TaxRate and TaxAmt into IGST. Rates 9 and 9 with LocType 0 give TaxRate
                    ' 18, CGSTPer 9 and SGSTPer 9. Rates 18 and 0 otherwise give TaxRate 18 and
                    ' IGSTPer 18.
                    BusyAccVchDetails.udtAdvReceiptDetails(j).TaxRate = RS7.Fields("TaxRate").Value + RS7.Fields("TaxRate1").Value
                    If BusyAccVchDetails.udtAdvReceiptDetails(j).LocalInterstate = 0 Then
                        BusyAccVchDetails.udtAdvReceiptDetails(j).CGSTPer = CDbl(RS7.Fields("TaxRate").Value)
                        BusyAccVchDetails.udtAdvReceiptDetails(j).SGSTPer = CDbl(RS7.Fields("TaxRate1").Value)
                        BusyAccVchDetails.udtAdvReceiptDetails(j).IGSTPer = 0
                        BusyAccVchDetails.udtAdvReceiptDetails(j).CGSTAmt = CDbl(RS7.Fields("TaxAmt").Value)
                        BusyAccVchDetails.udtAdvReceiptDetails(j).SGSTAmt = CDbl(RS7.Fields("TaxAmt1").Value)
                        BusyAccVchDetails.udtAdvReceiptDetails(j).IGSTAmt = 0
                    Else
                        BusyAccVchDetails.udtAdvReceiptDetails(j).CGSTPer = 0
                        BusyAccVchDetails.udtAdvReceiptDetails(j).SGSTPer = 0
                        BusyAccVchDetails.udtAdvReceiptDetails(j).IGSTPer = CDbl(RS7.Fields("TaxRate").Value)
                        BusyAccVchDetails.udtAdvReceiptDetails(j).CGSTAmt = 0
                        BusyAccVchDetails.udtAdvReceiptDetails(j).SGSTAmt = 0
                        BusyAccVchDetails.udtAdvReceiptDetails(j).IGSTAmt = CDbl(RS7.Fields("TaxAmt").Value)
                    End If
                    BusyAccVchDetails.udtAdvReceiptDetails(j).TaxAmt = CDbl(RS7.Fields("TaxableAmt").Value)
                    BusyAccVchDetails.udtAdvReceiptDetails(j).HSNNo = CStr(RS7.Fields("HSNCode").Value)
                    BusyAccVchDetails.udtAdvReceiptDetails(j).UNIT = CreateMasterAuto(RS7.Fields("CM1").Value, enm_Masters.Unit)
                    ' I1 maps to ITC as follows: 0 is NA, 3 is fully eligible, 2 is partly
                    ' eligible, and any other value is ineligible.
                    If RS7.Fields("I1").Value = 0 Then
                        BusyAccVchDetails.udtAdvReceiptDetails(j).ITC = ITCEligibility.NA
                    ElseIf RS7.Fields("I1").Value = 3 Then
                        BusyAccVchDetails.udtAdvReceiptDetails(j).ITC = ITCEligibility.Fully_Eligible_Credit
                    ElseIf RS7.Fields("I1").Value = 2 Then
                        BusyAccVchDetails.udtAdvReceiptDetails(j).ITC = ITCEligibility.Partialy_Eligilbe_Credit
                    Else
                        BusyAccVchDetails.udtAdvReceiptDetails(j).ITC = ITCEligibility.IneligbleCredit
                    End If

                    ' I3 is read through one of two enums. The two against-sale natures use
                    ' GSTNatureOnLessAdvnReceipt1, and every other nature uses
                    ' GSTNatureOnLessAdvnReceipt. The same code can mean different things: 14 is
                    ' DueToLimitationOfLaw on the sale side and Other on the other side. An I3
                    ' value not listed leaves TranNature at its default from ReDim.
                    If BusyAccVchDetails.GstNature = "Dr. Note Issued against Sale" Or BusyAccVchDetails.GstNature = "Cr. Note Issued against Sale" Then
                        Select Case RS7.Fields("I3").Value
                            Case 10 '"Normal"
                                BusyAccVchDetails.udtAdvReceiptDetails(j).TranNature = GSTNatureOnLessAdvnReceipt1.Normal
                            Case 2 '"SaleExcluded"
                                BusyAccVchDetails.udtAdvReceiptDetails(j).TranNature = GSTNatureOnLessAdvnReceipt1.SaleExcluded
                            Case 3 '"DiscountReceived"
                                BusyAccVchDetails.udtAdvReceiptDetails(j).TranNature = GSTNatureOnLessAdvnReceipt1.DiscountReceived
                            Case 6 '"QuantChange"
                                BusyAccVchDetails.udtAdvReceiptDetails(j).TranNature = GSTNatureOnLessAdvnReceipt1.QuantChange
                            Case 7 '"PriceChange"
                                BusyAccVchDetails.udtAdvReceiptDetails(j).TranNature = GSTNatureOnLessAdvnReceipt1.PriceChange
                            Case 8 '"RateDifferentails"
                                BusyAccVchDetails.udtAdvReceiptDetails(j).TranNature = GSTNatureOnLessAdvnReceipt1.RateDifferentails
                            Case 4 '"SaleReturn"
                                BusyAccVchDetails.udtAdvReceiptDetails(j).TranNature = GSTNatureOnLessAdvnReceipt1.SaleReturn
                            Case 5 '"Damages"
                                BusyAccVchDetails.udtAdvReceiptDetails(j).TranNature = GSTNatureOnLessAdvnReceipt1.Damages
                            Case 12 '"BadDebts"
                                BusyAccVchDetails.udtAdvReceiptDetails(j).TranNature = GSTNatureOnLessAdvnReceipt1.BadDebts
                            Case 13 '"InRespofGovtInsurance"
                                BusyAccVchDetails.udtAdvReceiptDetails(j).TranNature = GSTNatureOnLessAdvnReceipt1.InRespofGovtInsurance
                            Case 14 '"DueToLimitationOfLaw"
                                BusyAccVchDetails.udtAdvReceiptDetails(j).TranNature = GSTNatureOnLessAdvnReceipt1.DueToLimitationOfLaw
                            ' Code 15 on the sale side maps to Normal, the same as code 10.
                            Case 15 '"Other"
                                BusyAccVchDetails.udtAdvReceiptDetails(j).TranNature = GSTNatureOnLessAdvnReceipt1.Normal
                        End Select
                    Else
                        Select Case RS7.Fields("I3").Value
                            Case 10 '"Normal"
                                BusyAccVchDetails.udtAdvReceiptDetails(j).TranNature = GSTNatureOnLessAdvnReceipt.Normal
                            Case 9 '"Purchase-Return"
                                BusyAccVchDetails.udtAdvReceiptDetails(j).TranNature = GSTNatureOnLessAdvnReceipt.Purchase_Return
                            Case 11 '"Purchase-Excluded"
                                BusyAccVchDetails.udtAdvReceiptDetails(j).TranNature = GSTNatureOnLessAdvnReceipt.Purchase_Excluded
                            Case 6 '"QuantChange"
                                BusyAccVchDetails.udtAdvReceiptDetails(j).TranNature = GSTNatureOnLessAdvnReceipt.QuantChange
                            Case 7 '"PriceChange"
                                BusyAccVchDetails.udtAdvReceiptDetails(j).TranNature = GSTNatureOnLessAdvnReceipt.PriceChange
                            Case 8 '"RateDifferentails"
                                BusyAccVchDetails.udtAdvReceiptDetails(j).TranNature = GSTNatureOnLessAdvnReceipt.RateDifferentials
                            Case 16 '"Penalty-WEE-Act195"
                                BusyAccVchDetails.udtAdvReceiptDetails(j).TranNature = GSTNatureOnLessAdvnReceipt.Penalty_WEE_Act195
                            Case 17 '"Penalty-Not due to Breach-Act-21(2)"
                                BusyAccVchDetails.udtAdvReceiptDetails(j).TranNature = GSTNatureOnLessAdvnReceipt.Penalty_NotDuebreach_Act_212
                            Case 14 '"Other"
                                BusyAccVchDetails.udtAdvReceiptDetails(j).TranNature = GSTNatureOnLessAdvnReceipt.Other
                        End Select
                    End If
                    j = j + 1
                    RS7.MoveNext()
                Loop
            End If

            ' The advance-receipt section fills the same array from the same table. Here AdvAmt
            ' comes from D1, and no ITC or TranNature is set. An empty result jumps to
            ' SaveVoucher.
            If BusyAccVchDetails.GstNature = "Advance Receipt" Then 'Advance Receipt with PO
                RS7.Open("Select   * From  VchGSTSumItemWise  Where VchCode=" & BusyVchCode & "   Order By ItemSrNo", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                If RS7.RecordCount = 0 Then GoTo SaveVoucher
                j = 0
                Do While Not RS7.EOF
                    ReDim Preserve BusyAccVchDetails.udtAdvReceiptDetails(j + 1)
                    BusyAccVchDetails.udtAdvReceiptDetails(j).SrNo = j + 1
                    BusyAccVchDetails.udtAdvReceiptDetails(j).PartyCode = CreateMasterAuto(RS7.Fields("PartyCode").Value, enm_Masters.Party)
                    BusyAccVchDetails.udtAdvReceiptDetails(j).PartyStateCode = CreateMasterAuto(RS7.Fields("PartyStateCode").Value, enm_Masters.OtherState)
                    BusyAccVchDetails.udtAdvReceiptDetails(j).StateCode = BusyAccVchDetails.udtAdvReceiptDetails(j).PartyStateCode
                    BusyAccVchDetails.udtAdvReceiptDetails(j).LocalInterstate = RS7.Fields("LocType").Value
                    BusyAccVchDetails.udtAdvReceiptDetails(j).RefNo = RS7.Fields("OrgVchNo").Value
                    BusyAccVchDetails.udtAdvReceiptDetails(j).Dated = ConvertStrToDate(RS7.Fields("OrgVchDate").Value)
                    BusyAccVchDetails.udtAdvReceiptDetails(j).AdvAmt = RS7.Fields("D1").Value
                    BusyAccVchDetails.udtAdvReceiptDetails(j).TaxRate = RS7.Fields("TaxRate").Value + RS7.Fields("TaxRate1").Value
                    If BusyAccVchDetails.udtAdvReceiptDetails(j).LocalInterstate = 0 Then
                        BusyAccVchDetails.udtAdvReceiptDetails(j).CGSTPer = CDbl(RS7.Fields("TaxRate").Value)
                        BusyAccVchDetails.udtAdvReceiptDetails(j).SGSTPer = CDbl(RS7.Fields("TaxRate1").Value)
                        BusyAccVchDetails.udtAdvReceiptDetails(j).IGSTPer = 0
                        BusyAccVchDetails.udtAdvReceiptDetails(j).CGSTAmt = CDbl(RS7.Fields("TaxAmt").Value)
                        BusyAccVchDetails.udtAdvReceiptDetails(j).SGSTAmt = CDbl(RS7.Fields("TaxAmt1").Value)
                        BusyAccVchDetails.udtAdvReceiptDetails(j).IGSTAmt = 0
                    Else
                        BusyAccVchDetails.udtAdvReceiptDetails(j).CGSTPer = 0
                        BusyAccVchDetails.udtAdvReceiptDetails(j).SGSTPer = 0
                        BusyAccVchDetails.udtAdvReceiptDetails(j).IGSTPer = CDbl(RS7.Fields("TaxRate").Value)
                        BusyAccVchDetails.udtAdvReceiptDetails(j).CGSTAmt = 0
                        BusyAccVchDetails.udtAdvReceiptDetails(j).SGSTAmt = 0
                        BusyAccVchDetails.udtAdvReceiptDetails(j).IGSTAmt = CDbl(RS7.Fields("TaxAmt").Value)
                    End If
                    ' As in the section above, TaxAmt receives the taxable amount.
                    BusyAccVchDetails.udtAdvReceiptDetails(j).TaxAmt = CDbl(RS7.Fields("TaxableAmt").Value)
                    BusyAccVchDetails.udtAdvReceiptDetails(j).HSNNo = CStr(RS7.Fields("HSNCode").Value)
                    BusyAccVchDetails.udtAdvReceiptDetails(j).UNIT = CreateMasterAuto(RS7.Fields("CM1").Value, enm_Masters.Unit)
                    j = j + 1
                    RS7.MoveNext()
                Loop
            End If

            ' Both spellings of the registered-expense nature reach this section, and each
            ' VchGSTSumItemWise row becomes one udtRegB2BDetails entry. An empty result jumps to
            ' SaveVoucher.
            If BusyAccVchDetails.GstNature = "Registered Expense(B2B)" Or BusyAccVchDetails.GstNature = "Registered Expense (B2B)" Then
                RS7.Open("Select   * From  VchGSTSumItemWise  Where VchCode=" & BusyVchCode & "   Order By ItemSrNo", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                If RS7.RecordCount = 0 Then GoTo SaveVoucher
                j = 0
                Do While Not RS7.EOF
                    ReDim Preserve BusyAccVchDetails.udtRegB2BDetails(j + 1)
                    ' AccountName and Party both hold the source party's name, while AccountCode
                    ' and PartyCode both hold its converted code.
                    BusyAccVchDetails.udtRegB2BDetails(j).AccountName = BusyMasterCode2Name(RS7.Fields("PartyCode").Value)
                    BusyAccVchDetails.udtRegB2BDetails(j).PurInvNo = CStr(RS7.Fields("Vchno").Value)
                    ' PurInvNo and PurInvDate take the row's Vchno and VchDate as text.
                    BusyAccVchDetails.udtRegB2BDetails(j).PurInvDate = CStr(RS7.Fields("VchDate").Value)
                    BusyAccVchDetails.udtRegB2BDetails(j).HSNCode = CStr(RS7.Fields("HSNCode").Value)
                    ' Unit holds the converted unit code as text, and UnitCode holds the same code
                    ' as a number.
                    BusyAccVchDetails.udtRegB2BDetails(j).Unit = CStr(CreateMasterAuto(CLng(RS7.Fields("CM1").Value), enm_Masters.Unit))
                    BusyAccVchDetails.udtRegB2BDetails(j).Taxableamt = CDbl(RS7.Fields("TaxableAmt").Value)
                    ' GstRate is the sum of both rates, and LocType splits it the same way as in
                    ' the type 17/18 section.
                    BusyAccVchDetails.udtRegB2BDetails(j).GstRate = CDbl(RS7.Fields("TaxRate").Value + RS7.Fields("TaxRate1").Value)
                    If RS7.Fields("LocType").Value = 0 Then
                        BusyAccVchDetails.udtRegB2BDetails(j).CGStRate = CDbl(RS7.Fields("TaxRate").Value)
                        BusyAccVchDetails.udtRegB2BDetails(j).SGStRate = CDbl(RS7.Fields("TaxRate1").Value)
                        BusyAccVchDetails.udtRegB2BDetails(j).IGStRate = 0
                        BusyAccVchDetails.udtRegB2BDetails(j).CGST = CDbl(RS7.Fields("TaxAmt").Value)
                        BusyAccVchDetails.udtRegB2BDetails(j).SGST = CDbl(RS7.Fields("TaxAmt1").Value)
                        BusyAccVchDetails.udtRegB2BDetails(j).IGST = 0
                    Else
                        BusyAccVchDetails.udtRegB2BDetails(j).CGStRate = 0
                        BusyAccVchDetails.udtRegB2BDetails(j).SGStRate = 0
                        BusyAccVchDetails.udtRegB2BDetails(j).IGStRate = CDbl(RS7.Fields("TaxRate").Value)
                        BusyAccVchDetails.udtRegB2BDetails(j).CGST = 0
                        BusyAccVchDetails.udtRegB2BDetails(j).SGST = 0
                        BusyAccVchDetails.udtRegB2BDetails(j).IGST = CDbl(RS7.Fields("TaxAmt").Value)
                    End If
                    BusyAccVchDetails.udtRegB2BDetails(j).ITC = CStr(0)
                    BusyAccVchDetails.udtRegB2BDetails(j).Party = BusyMasterCode2Name(RS7.Fields("PartyCode").Value)
                    BusyAccVchDetails.udtRegB2BDetails(j).TaxCat = 0
                    BusyAccVchDetails.udtRegB2BDetails(j).TaxCat = 0
                    BusyAccVchDetails.udtRegB2BDetails(j).State = BusyMasterCode2Name(RS7.Fields("PartyStateCode").Value)
                    ' StateCode is the converted state code stored as text, and it is read back as
                    ' a Long for ParyStateCode, so both hold the same number.
                    BusyAccVchDetails.udtRegB2BDetails(j).StateCode = CStr(CreateMasterAuto(CLng(RS7.Fields("PartyStateCode").Value), enm_Masters.OtherState))
                    ' ActCentral gets the raw LocType value, and ActCentralCode repeats the
                    ' party's converted code.
                    BusyAccVchDetails.udtRegB2BDetails(j).ActCentral = RS7.Fields("LocType").Value
                    BusyAccVchDetails.udtRegB2BDetails(j).AccountCode = CreateMasterAuto(CLng(RS7.Fields("PartyCode").Value), enm_Masters.Party)
                    BusyAccVchDetails.udtRegB2BDetails(j).PartyCode = CreateMasterAuto(CLng(RS7.Fields("PartyCode").Value), enm_Masters.Party)
                    BusyAccVchDetails.udtRegB2BDetails(j).ParyStateCode = CLng(BusyAccVchDetails.udtRegB2BDetails(j).StateCode)
                    BusyAccVchDetails.udtRegB2BDetails(j).ActCentralCode = BusyAccVchDetails.udtRegB2BDetails(j).AccountCode
                    BusyAccVchDetails.udtRegB2BDetails(j).ItCCode = 0
                    BusyAccVchDetails.udtRegB2BDetails(j).UnitCode = CreateMasterAuto(CLng(RS7.Fields("CM1").Value), enm_Masters.Unit)
                    ' TypeOfDealer is fixed at 1, while ITC, TaxCat and ItCCode are fixed at 0.
                    BusyAccVchDetails.udtRegB2BDetails(j).TypeOfDealer = 1
                    j = j + 1
                    RS7.MoveNext()
                Loop
            End If

            ' The consolidated RCM section fills udtAccGSTSummaryDetails. An empty result jumps to
            ' NOItem rather than SaveVoucher, but GstNature holds the RCM value there, so the
            ' GST-payment test fails and the save follows all the same.
            If BusyAccVchDetails.GstNature = "Consolidated RCM Payable" Then
                RS7.Open("Select  * from VchGSTSumItemWise Where VchCode=" & BusyVchCode & " Order By ItemSrNo", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                If RS7.RecordCount = 0 Then GoTo NOItem
                Dim RCMFlg As Integer
                Dim GstElg As Integer
                Dim AssbleVal As Double
                Dim GstLoc As Integer
                j = 0
                Do While Not RS7.EOF
                    AssbleVal = 0
                    RCMFlg = 0
                    GstElg = 0
                    GstLoc = RS7.Fields("LocType").Value
                    ' I3 = 102 marks the row as reverse charge with RCMFlg 1; any other value
                    ' leaves 0.
                    If RS7.Fields("I3").Value = 102 Then
                        'Rev. Charge
                        RCMFlg = 1
                    End If

                    ' I1 maps to GstElg as 0 to 0, 3 to 1, 2 to 2, and anything else to 0. Unlike
                    ' the ITC mapping above, unknown values are not marked ineligible.
                    If RS7.Fields("I1").Value = 0 Then
                        GstElg = 0
                    ElseIf RS7.Fields("I1").Value = 3 Then
                        GstElg = 1
                    ElseIf RS7.Fields("I1").Value = 2 Then
                        GstElg = 2
                    Else
                        GstElg = 0
                    End If
                    ' ActualAmt is the taxable amount plus both tax amounts, cess and surcharge.
                    ' Taxable 1000, taxes 90 and 90, cess 0 and surcharge 0 give 1180.
                    AssbleVal = CDbl(RS7.Fields("TaxableAmt").Value) + CDbl((RS7.Fields("TaxAmt").Value)) + CDbl((RS7.Fields("TaxAmt1").Value)) + CDbl((RS7.Fields("AcessAmt").Value)) + CDbl((RS7.Fields("SurchargeAmt").Value))
                    ReDim Preserve BusyAccVchDetails.udtAccGSTSummaryDetails(j + 1)
                    ' This is 0 for a new voucher or the existing code found by the duplicate
                    ' check.
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).VchCode = BusyAccVchDetails.Vchcode
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).RecType = 61 'Value of Rec Type In GST Master Selection Dialog(61)
                    ' SrNo here starts at 0, while the other GST arrays number from 1.
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).SrNo = j
                    ' The item code is converted as a Party master.
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).ItemCode = CreateMasterAuto(CLng(RS7.Fields("ItemCode").Value), enm_Masters.Party)
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).HSNCode = CStr(RS7.Fields("HSNCode").Value)
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).SENo = ""
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).TaxCat = CreateMasterAuto(CLng(RS7.Fields("TaxCatCode").Value), enm_Masters.TaxCategory)
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).STPTCode = 0
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).TaxOnMrp = 0
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).ItmMainQty = 0
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).ItmAltQty = 0
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).ItmSubQty = 0
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).PartyCode = CreateMasterAuto(CLng(RS7.Fields("PartyCode").Value), enm_Masters.Party)
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).PartyState = CreateMasterAuto(CLng(RS7.Fields("PartyStateCode").Value), enm_Masters.OtherState)
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).PartyStateCode = CreateMasterAuto(CLng(RS7.Fields("PartyStateCode").Value), enm_Masters.OtherState)
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).LocalInterstate = GstLoc
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).ZeroTaxType = 0
                    ' CompState and CompStateCode both take the converted party state.
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).CompState = BusyAccVchDetails.udtAccGSTSummaryDetails(j).PartyState
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).CompStateCode = BusyAccVchDetails.udtAccGSTSummaryDetails(j).PartyState
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).GSTRepBasis = 0
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).TypeOfDealear = 0
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).ActualAmt = AssbleVal
                    ' TaxAmt receives the taxable amount, and TaxRate takes only the first rate
                    ' column, unlike the summed rate in the other sections.
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).TaxAmt = CDbl(RS7.Fields("TaxableAmt").Value)
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).TaxRate = CDbl(RS7.Fields("TaxRate").Value)
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).RefNo = ""
                    If RS7.Fields("LocType").Value = 0 Then
                        BusyAccVchDetails.udtAccGSTSummaryDetails(j).CGSTPer = CDbl(RS7.Fields("TaxRate").Value)
                        BusyAccVchDetails.udtAccGSTSummaryDetails(j).SGSTPer = CDbl(RS7.Fields("TaxRate1").Value)
                        BusyAccVchDetails.udtAccGSTSummaryDetails(j).IGSTPer = 0
                        BusyAccVchDetails.udtAccGSTSummaryDetails(j).CGSTAmt = CDbl(RS7.Fields("TaxAmt").Value)
                        BusyAccVchDetails.udtAccGSTSummaryDetails(j).SGSTAmt = CDbl(RS7.Fields("TaxAmt1").Value)
                        BusyAccVchDetails.udtAccGSTSummaryDetails(j).IGSTAmt = 0
                    Else
                        BusyAccVchDetails.udtAccGSTSummaryDetails(j).CGSTPer = 0
                        BusyAccVchDetails.udtAccGSTSummaryDetails(j).SGSTPer = 0
                        BusyAccVchDetails.udtAccGSTSummaryDetails(j).IGSTPer = CDbl(RS7.Fields("TaxRate").Value)
                        BusyAccVchDetails.udtAccGSTSummaryDetails(j).CGSTAmt = 0
                        BusyAccVchDetails.udtAccGSTSummaryDetails(j).SGSTAmt = 0
                        BusyAccVchDetails.udtAccGSTSummaryDetails(j).IGSTAmt = CDbl(RS7.Fields("TaxAmt").Value)
                    End If
                    ' Surcharge and cess rates and amounts are copied as read.
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).Surcharge = CDbl(RS7.Fields("SurchargeRate").Value)
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).SurchargeAmt = CDbl(RS7.Fields("SurchargeAmt").Value)
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).ACessRate = CDbl(RS7.Fields("AcessRate").Value)
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).ACessAmt = CDbl(RS7.Fields("AcessAmt").Value)
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).RCMNature = RCMFlg
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).ITCIlligibility = GstElg
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).UnitCode = CreateMasterAuto(CLng(RS7.Fields("Cm1").Value), enm_Masters.Unit)
                    ' OrgVchNo comes from OrgVchNO, and the date comes from VchDate through CDate,
                    ' not from OrgVchDate through ConvertStrToDate as in the other sections.
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).OrgVchNo = CStr(RS7.Fields("OrgVchNO").Value)
                    BusyAccVchDetails.udtAccGSTSummaryDetails(j).OrgVchDate = CDate(RS7.Fields("VchDate").Value)
                    j = j + 1
                    RS7.MoveNext()
                Loop
            End If

' NOItem is reached by falling through from the sections above or from the empty RCM branch.
NOItem:
            ' The GST payment section reads GSTInfo rows into the single udtMasterGstPymtDetails
            ' structure. Each row overwrites every field, so with several rows only the last row's
            ' values are saved.
            If BusyAccVchDetails.GstNature = "GST Payment to Government" Then ' GST Challan
                RS7.Open("Select   * From  GSTInfo  Where VchCode=" & BusyVchCode & " ", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                If RS7.RecordCount = 0 Then GoTo SaveVoucher
                j = 0
                Do While Not RS7.EOF
                    ' The payment type, id and record-type fields are fixed values, not read from
                    ' the row.
                    BusyAccVchDetails.udtMasterGstPymtDetails.PayMentType = "Regular Payment"
                    BusyAccVchDetails.udtMasterGstPymtDetails.PayMentID = CStr(0)
                    BusyAccVchDetails.udtMasterGstPymtDetails.I1 = 0
                    BusyAccVchDetails.udtMasterGstPymtDetails.RecType = CStr(0)
                    BusyAccVchDetails.udtMasterGstPymtDetails.RecTypeID = CStr(1)
                    BusyAccVchDetails.udtMasterGstPymtDetails.Description = ""
                    'Tax Paid
                    BusyAccVchDetails.udtMasterGstPymtDetails.PeriodEnding = CDate(RS7.Fields("Date").Value)
                    BusyAccVchDetails.udtMasterGstPymtDetails.TaxCGST = CDbl(RS7.Fields("CGSTAmt").Value)
                    BusyAccVchDetails.udtMasterGstPymtDetails.TaxSGST = CDbl(RS7.Fields("SGSTAmt").Value)
                    BusyAccVchDetails.udtMasterGstPymtDetails.TaxIGST = CDbl(RS7.Fields("IGSTAmt").Value)
                    ' Each total is the sum of its three heads and is computed after those heads
                    ' are set, so CGSTAmt 50, SGSTAmt 50 and IGSTAmt 0 give TotalTax 100. Interest
                    ' comes from D1 to D3, penalty from D6 to D8 and late fee from D11 to D13,
                    ' each in CGST, SGST, IGST order.
                    BusyAccVchDetails.udtMasterGstPymtDetails.TotalTax = BusyAccVchDetails.udtMasterGstPymtDetails.TaxCGST + BusyAccVchDetails.udtMasterGstPymtDetails.TaxSGST + BusyAccVchDetails.udtMasterGstPymtDetails.TaxIGST
                    BusyAccVchDetails.udtMasterGstPymtDetails.IntCGST = CDbl(RS7.Fields("D1").Value)
                    BusyAccVchDetails.udtMasterGstPymtDetails.IntSGST = CDbl(RS7.Fields("D2").Value)
                    BusyAccVchDetails.udtMasterGstPymtDetails.IntIGST = CDbl(RS7.Fields("D3").Value)
                    BusyAccVchDetails.udtMasterGstPymtDetails.TotalInt = BusyAccVchDetails.udtMasterGstPymtDetails.IntCGST + BusyAccVchDetails.udtMasterGstPymtDetails.IntSGST + BusyAccVchDetails.udtMasterGstPymtDetails.IntIGST
                    BusyAccVchDetails.udtMasterGstPymtDetails.PenlCGST = CDbl(RS7.Fields("D6").Value)
                    BusyAccVchDetails.udtMasterGstPymtDetails.PenlSGST = CDbl(RS7.Fields("D7").Value)
                    BusyAccVchDetails.udtMasterGstPymtDetails.PenlIGST = CDbl(RS7.Fields("D8").Value)
                    BusyAccVchDetails.udtMasterGstPymtDetails.TotalPen = BusyAccVchDetails.udtMasterGstPymtDetails.PenlCGST + BusyAccVchDetails.udtMasterGstPymtDetails.PenlSGST + BusyAccVchDetails.udtMasterGstPymtDetails.PenlIGST
                    BusyAccVchDetails.udtMasterGstPymtDetails.LateFCGST = CDbl(RS7.Fields("D11").Value)
                    BusyAccVchDetails.udtMasterGstPymtDetails.LateFSGST = CDbl(RS7.Fields("D12").Value)
                    BusyAccVchDetails.udtMasterGstPymtDetails.LateFIGST = CDbl(RS7.Fields("D13").Value)
                    BusyAccVchDetails.udtMasterGstPymtDetails.TotalLatefee = BusyAccVchDetails.udtMasterGstPymtDetails.LateFCGST + BusyAccVchDetails.udtMasterGstPymtDetails.LateFSGST + BusyAccVchDetails.udtMasterGstPymtDetails.LateFIGST
                    BusyAccVchDetails.udtMasterGstPymtDetails.ChallaNo = CStr(RS7.Fields("ChallanNo").Value)
                    ' Challan and cheque dates are converted from text by ConvertStrToDate, while
                    ' the numbers and bank name and code are kept as text.
                    BusyAccVchDetails.udtMasterGstPymtDetails.ChallanDate = ConvertStrToDate(RS7.Fields("ChallanDate").Value)
                    BusyAccVchDetails.udtMasterGstPymtDetails.ChequeNo = CStr(RS7.Fields("ChequeNo").Value)
                    BusyAccVchDetails.udtMasterGstPymtDetails.ChequeDate = ConvertStrToDate(RS7.Fields("ChequeDate").Value)
                    BusyAccVchDetails.udtMasterGstPymtDetails.BankName = CStr(RS7.Fields("BankName").Value)
                    BusyAccVchDetails.udtMasterGstPymtDetails.BankCode = CStr(RS7.Fields("BankCode").Value)
                    RS7.MoveNext()
                Loop
            End If

' SaveVoucher is the common end of every path that is neither a skip nor a failure, including the
' jumps taken when a GST section finds no rows.
SaveVoucher:
            ' The whole structure is saved in one call, together with the voucher type,
            ' DollarUserName, the books-from date and Date.MinValue.
            ACC.SetAccvchDetails(BusyAccVchDetails, AccVchType, DollarUserName, CompInfo.BooksFrom_Roman, Date.MinValue)
            ' The source Tran1 row is updated only after the save returns without an exception,
            ' copying its Stamp column into D1. An exception in SetAccvchDetails leaves D1
            ' unchanged.
            BusyConn.Execute("Update Tran1  Set D1=Stamp Where VchCode=" & RS.Fields("VchCode").Value.ToString)

            ' A successful save is recorded both in SaveLog and in the error log file, with the
            ' same message.
            SaveLog(P_VchName, BusyAccVchDetails.VchDate, BusyAccVchDetails.VchNo, "Voucher Save Successfully !")
            SaveErrorToErrorLogFile(CurrentRunningPosition, Trim(RS.Fields("VchNo").Value), Trim(RS.Fields("Date").Value), "Voucher Save Successfully !", "")
        Catch ex As Exception
            ' An exception is written to three places: the error log with GetErrorDetails, the
            ' "Error" text file with the full exception text, and SaveLog. RS's VchNo and Date are
            ' read again here for the log entry.
            SaveErrorToErrorLogFile(CurrentRunningPosition, Trim(RS.Fields("VchNo").Value), Trim(RS.Fields("Date").Value), GetErrorDetails(ex), "")
            SaveTextFile("Error", "Saving Error " & ex.ToString)
            SaveLog(P_VchName, BusyAccVchDetails.VchDate, BusyAccVchDetails.VchNo, ex.ToString)
        Finally
            ' Runs on every way out of the Try, the Exit Sub and GoTo Err_ included.
            For Each R As ADODB.Recordset In {RS4, TargetRS, BusyrsEachMaster, RS6, RS7}
                ' Each recordset may be Nothing, when an early exit came before it was created, or
                ' created but never opened, as RS7 is for most vouchers, so both cases are checked
                ' before Close.
                If R IsNot Nothing AndAlso R.State = ObjectStateEnum.adStateOpen Then R.Close()
            Next
        End Try
        ' Keeps a normal end of the method from falling into the Err_ block.
        Exit Sub
' Err_ is reached only through GoTo, with a message in Err, and after the Finally block has closed
' the recordsets. The message goes to the same three logs as an exception; nothing is saved and D1
' on the source row stays unchanged.
Err_:
        SaveErrorToErrorLogFile(CurrentRunningPosition, Trim(RS.Fields("VchNo").Value), Trim(RS.Fields("Date").Value), Err, "")
        SaveTextFile("Error", "Saving Error " & Err)
        SaveLog(P_VchName, BusyAccVchDetails.VchDate, BusyAccVchDetails.VchNo, Err)
    End Sub

End Class
