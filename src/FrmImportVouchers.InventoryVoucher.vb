Imports ADODB

Partial Public Class FrmImportVouchers
    Inherits Form

    ''' <summary>
    ''' Builds one sale, purchase, return, challan, order or quotation voucher from the source row in
    ''' RS, as SaveStockJournalVoucher builds a stock journal, and saves it through the voucher
    ''' library. The party is the account in MasterCode1, the material centre CM1 and the sale or
    ''' purchase type CM2; missing masters are created. Every outcome is written to both logs.
    ''' </summary>
    Private Sub SaveInventoryVoucher(ByVal RS As Recordset, ByVal P_VchName As String)
        ' One counter serves four loops in turn: item rows, bill sundry rows, bill references and
        ' the job-detail inserts. Each loop resets it to 0 first, the last one through its For.
        Dim iCnt1 As Integer
        Dim objIVouchers As New DEN21.InventryVoucherUDT
        ' Each failed lookup sets this text just before jumping to FormatError, which writes it to
        ' both logs.
        Dim ErrorMsg As String = ""
        Dim VchType As Integer
        Dim SeriesName As String
        Dim ItemCount As Integer
        Dim udtSaleVchHdr As New DEN21.InventryVoucherUDT.TranSaleVchHeaderDetails
        ' One command object is reused throughout. Its connection switches between DollarConn,
        ' BusyConn and MyAtConn, so each query must follow the right ActiveConnection assignment.
        Dim Cmd As New Command

        Try
            ' The source voucher code keys every later source query on Tran2 and Tran3, and the
            ' final update that marks the voucher.
            Dim BusyVchCode As Long = RS.Fields("VchCode").Value
            ' The id joins the shared prefix, source type, trimmed number and source code with
            ' slashes. Type 9, number " 15 " and code 204 end the id in "/9/15/204". The duplicate
            ' check below matches on this id.
            Dim ExternalVchId As String = Publicvariables.ExternalVchId & "/" & RS.Fields("VchType").Value.ToString.Trim & "/" & _
                            RS.Fields("VchNo").Value.ToString.Trim & "/" & BusyVchCode
            VchType = RS.Fields("VchType").Value
            ' Sale-side vouchers take a sale type and the bill sundries' sale heads, the others a
            ' purchase type and the purchase heads. Stock leaves with a sale, a purchase return and a
            ' delivery note.
            Dim SaleSide As Boolean = (VchType = 3 Or VchType = 9 Or VchType = 11 Or VchType = 12 Or VchType = 26)
            Dim BinSign As Integer = 1
            If VchType = 9 Or VchType = 10 Or VchType = 11 Then BinSign = -1

            ' PadLeft right-aligns the number in 20 characters, so "15" becomes 18 spaces then
            ' "15". It does not shorten a longer number.
            udtSaleVchHdr.Vchno = RS.Fields("VchNo").Value.ToString.Trim.PadLeft(20)
            udtSaleVchHdr.VchType = VchType
            udtSaleVchHdr.VchDate = CDate(RS.Fields("Date").Value)
            udtSaleVchHdr.VchDualDate = udtSaleVchHdr.VchDate
            udtSaleVchHdr.ExternalVchId = ExternalVchId
            ' The net amount is taken as stored in base currency, not recomputed from the rows.
            udtSaleVchHdr.VchNetAmt = RS.Fields("VchAmtBaseCur").Value
            SeriesName = Publicvariables.BusyMasterCode2Name(RS.Fields("VchSeriesCode").Value.ToString)
            ' Drops the two-character prefix of the source series name.
            SeriesName = Microsoft.VisualBasic.Right(SeriesName, SeriesName.Length - 2)
            ' A name with no matching series gives 0. That is rejected below, but only after the
            ' party, material centre and type masters have been looked up.
            udtSaleVchHdr.SeriesCode = C_MS.MasterSeriesName2Code(SeriesName, VchType)

            ' A voucher imported before is skipped with RadioButton2, else saved over under its
            ' target code and number.
            Cmd.ActiveConnection = DollarConn
            ' The length guard keeps vouchers with an empty id from matching. The id is bound to
            ' the ? parameter, so it needs no quoting.
            Cmd.CommandText = "Select VchCode,VchNo,AutoVchNo From Tran1 Where Len(ExternalVchId)>0 and ExternalVchId=?"
            Dim mRdoTran As Recordset = Cmd.Execute(Nothing, ExternalVchId)
            If mRdoTran.RecordCount > 0 Then
                ' This skip writes only the Progress text file. SaveLog and the error-log file are
                ' not called, so the on-screen list gets no row for it.
                If RadioButton2.Checked = True Then
                    SaveTextFile("Progress", vbNewLine & Now & vbTab & "Voucher Already Exist " & vbTab & "VchNo " & udtSaleVchHdr.Vchno & vbTab & "Date " & udtSaleVchHdr.VchDate)
                    Exit Sub
                End If
                ' The target code is passed to SaveInvVoucher below. Left after PadLeft keeps 20
                ' characters, so a 22-character number keeps its first 20.
                udtSaleVchHdr.VchCode = mRdoTran.Fields("VchCode").Value
                udtSaleVchHdr.Vchno = Microsoft.VisualBasic.Left(mRdoTran.Fields("VchNo").Value.ToString.Trim.PadLeft(20), 20)
                udtSaleVchHdr.AutoVchNo = mRdoTran.Fields("AutoVchNo").Value
            End If

            udtSaleVchHdr.PartyName = Publicvariables.BusyMasterCode2Name(RS.Fields("MasterCode1").Value.ToString)
            ' CreateMasterAuto returns the target code of the source master. Only the series and
            ' material centre codes are tested for 0 below.
            udtSaleVchHdr.Party = CreateMasterAuto(RS.Fields("MasterCode1").Value, DEN21.enm_Masters.Party)
            udtSaleVchHdr.MatCentName = Publicvariables.BusyMasterCode2Name(RS.Fields("CM1").Value.ToString)
            udtSaleVchHdr.MatCent = CreateMasterAuto(RS.Fields("CM1").Value, BusyMasterTypeEnum.CostCenters)
            If SaleSide = True Then
                udtSaleVchHdr.SalePurType = CreateMasterAuto(RS.Fields("CM2").Value, BusyMasterTypeEnum.SaleType)
            Else
                udtSaleVchHdr.SalePurType = CreateMasterAuto(RS.Fields("CM2").Value, BusyMasterTypeEnum.PurchaseType)
            End If
            ' The series is checked first, so a voucher lacking both a series and a material
            ' centre reports only the series.
            If udtSaleVchHdr.SeriesCode = 0 Then
                ErrorMsg = "Voucher Series Not Found  (Name : " & SeriesName & ")"
                ' GoTo leaves the Try block without running the Catch.
                GoTo FormatError
            ElseIf udtSaleVchHdr.MatCent = 0 And UdtInvConfig.udtInvMultiGodownDet.EnableItemLevelMC = False Then
                ErrorMsg = "Material Center Not Found  (Name : " & udtSaleVchHdr.MatCentName & ")"
                GoTo FormatError
            End If

            ' Each Now call is separate, so these stamps can differ by the time the lines take to
            ' run.
            udtSaleVchHdr.CreationTime = Now
            udtSaleVchHdr.CreationDate = Now
            udtSaleVchHdr.UserName = Publicvariables.DollarUserName
            udtSaleVchHdr.PrintingTime = Now
            udtSaleVchHdr.PrintingDate = Now
            udtSaleVchHdr.ApprovedBy = Publicvariables.DollarUserName
            udtSaleVchHdr.AuditBy = Publicvariables.DollarUserName
            udtSaleVchHdr.CurrencySymbol = 1
            udtSaleVchHdr.VchWiseMC = True
            udtSaleVchHdr.PreparationDate = Now
            udtSaleVchHdr.PreparationTime = Now
            ' An empty string results here if the date lookup fails, since
            ' SetRomanDate_2_NepaliDate swallows its errors.
            udtSaleVchHdr.NepaliDate = SetRomanDate_2_NepaliDate(udtSaleVchHdr.VchDate)
            ' Because + binds tighter than &, the second part is the begin year plus one. The
            ' result is the begin year, a hyphen and the following year.
            udtSaleVchHdr.NepaliFY = Year(CompInfo.FYBegin) & "-" & Year(CompInfo.FYBegin) + 1
            ' A material receipt opens a job under its own voucher number.
            udtSaleVchHdr.JobworkID = RS.Fields("VchNo").Value.ToString.Trim
            udtSaleVchHdr.JobworkDate = udtSaleVchHdr.VchDate

            ' Types 4 and 11 map to the NRGP record type and every other type to Fixed Mode.
            Dim Rectype As String = "Fixed Mode"
            If VchType = 4 Or VchType = 11 Then Rectype = "NRGP - Non Returnable Goods"
            ' The record type and its adjustment type both come from GetVchRectypeID in "Direct"
            ' mode.
            Dim udtVchTypeID As TranModule.udtRectypeID = TranModule.GetVchRectypeID(VchType, Rectype, "Direct")
            udtSaleVchHdr.Rectype = udtVchTypeID.newRectypeID
            udtSaleVchHdr.RectypeAdjustID = udtVchTypeID.AdjRectypeID

            ' This currency code and a rate of 1 stand unless CM5 names a currency.
            udtSaleVchHdr.CurrencyCode = 1391
            udtSaleVchHdr.CurrencyRate = 1
            ' Val of empty or non-numeric text gives 0, so such a CM5 keeps the code and rate set
            ' above.
            If Val(RS.Fields("CM5").Value.ToString) > 0 Then
                udtSaleVchHdr.CurrencyCode = C_MS.MasterName2Code(Publicvariables.BusyMasterCode2Name(RS.Fields("CM5").Value.ToString), DEN21.enm_Masters.Currency)
                ' The rate is taken before the code is checked. A failed lookup leaves the rate
                ' set, but the voucher is not saved.
                udtSaleVchHdr.CurrencyRate = RS.Fields("CurConRate").Value
                If udtSaleVchHdr.CurrencyCode = 0 Then
                    ErrorMsg = "Currency Master Not Found  (Name : " & Publicvariables.BusyMasterCode2Name(RS.Fields("CM5").Value.ToString) & ")"
                    GoTo FormatError
                End If
            End If

            ' 1000 slots each, filled from 0; unused slots keep no item or bill sundry code.
            ReDim udtSaleVchHdr.GridInfo(999)
            ' More than 1000 item or bill sundry rows would index past these arrays and end in the
            ' Catch.
            ReDim udtSaleVchHdr.GridBSInfo(999)

            Cmd.ActiveConnection = BusyConn
            ' Item rows are read in source SrNo order and renumbered from 1, so gaps in the source
            ' numbering close up.
            Cmd.CommandText = "Select * From Tran2 Where RecType In (2,7) and VchCode=? Order by SrNo"
            Dim RsTran2 As Recordset = Cmd.Execute(Nothing, BusyVchCode)
            iCnt1 = 0
            While Not RsTran2.EOF
                With udtSaleVchHdr.GridInfo(iCnt1)
                    .SrNo = iCnt1 + 1
                    .ItemCode = CreateMasterAuto(RsTran2.Fields("MasterCode1").Value, BusyMasterTypeEnum.Items)
                    ' One row that cannot be mapped abandons the whole voucher, including the rows
                    ' already filled.
                    If .ItemCode = 0 Then
                        ErrorMsg = "Item Master Not Found At SrNo " & iCnt1 + 1 & " (Name : " & Publicvariables.BusyMasterCode2Name(RsTran2.Fields("MasterCode1").Value.ToString) & ")"
                        GoTo FormatError
                    End If
                    .VchType = VchType
                    .VchDate = udtSaleVchHdr.VchDate
                    .VchDualDate = udtSaleVchHdr.VchDate
                    .Vchno = udtSaleVchHdr.Vchno
                    .PartyCode = udtSaleVchHdr.Party
                    .MatCentCode = udtSaleVchHdr.MatCent
                    .MatCentName = udtSaleVchHdr.MatCentName
                    ' With item-level material centres on, the row's centre comes from its own
                    ' MasterCode2 instead of the header's. The bin row below uses this code.
                    If UdtInvConfig.udtInvMultiGodownDet.EnableItemLevelMC = True Then .MatCentCode = CreateMasterAuto(RsTran2.Fields("MasterCode2").Value, BusyMasterTypeEnum.CostCenters)

                    ' Units and conversion factors come from the target item, not from the source
                    ' row.
                    Dim udtItem As DEN21.NewMasterService.udtMasterItem = C_NMS.LoadItemInfo_Vch(.ItemCode)
                    .ItemName = udtItem.Name
                    .MainUnit = udtItem.MainUnit
                    .AltUnit = udtItem.AltUnit
                    .SubUnit = udtItem.SubUnit
                    .ConFAU = udtItem.AltConFact
                    .ConFTypeAU = udtItem.AltConType
                    .ConFSU = udtItem.SubConFact
                    .ConFTypeSU = udtItem.subConType
                    .PerUnitSelectionName = udtItem.MainUnit
                    ' The unit code from CM3 is stored in all three unit fields alike.
                    .GrdTag_UnitName = CreateMasterAuto(RsTran2.Fields("CM3").Value, DEN21.enm_Masters.Unit)
                    .GrdTag_Unit = .GrdTag_UnitName
                    .PerUnitSelection = .GrdTag_UnitName

                    ' Row quantities are positive; the bin row below gives them the direction.
                    .MainQty = GetDoubleValue(RsTran2.Fields("Value1").Value)
                    .AltQty = GetDoubleValue(RsTran2.Fields("Value2").Value)
                    ' Sub quantities copy the alternate quantity, and the free-quantity totals
                    ' equal the plain quantities, so no free quantity is carried over.
                    .SubQty = .AltQty
                    .MainQtyPlusFreeQty = .MainQty
                    .AltQtyPlusFreeQty = .AltQty
                    .SubQtyPlusFreeQty = .SubQty
                    .BillMainQty = .MainQty
                    .BillAltQty = .AltQty
                    .BillSubQty = .SubQty
                    ' D4 is the list price, D3 the alternate price, D2 the net price, D5 the amount.
                    .ListPrice = RsTran2.Fields("D4").Value
                    .ListPriceMU = .ListPrice
                    .ListPriceAU = RsTran2.Fields("D3").Value
                    .ListPriceSU = .ListPriceAU
                    .RatePerUnit = .ListPrice
                    .ListPriceAllUnit = .ListPrice
                    .Price = RsTran2.Fields("D2").Value
                    .NetPriceMU = .Price
                    .NetPriceAU = .ListPriceAU
                    ' The sub-unit net price copies the alternate list price, as SubQty copies
                    ' AltQty.
                    .NetPriceSU = .ListPriceAU
                    .NetPriceAllUnit = .Price
                    .Amount = RsTran2.Fields("D5").Value
                    .AmtBeforeTax = .Amount
                    .ItemCostPriceBSundryAdjustment = .Amount
                    .NetAmt = .Amount
                    .NetAmt_MultiCurr = .Amount
                    .CurrencyCode = udtSaleVchHdr.CurrencyCode
                    .CurrencyRate = udtSaleVchHdr.CurrencyRate

                    ' One bin row, in the default bin of the row's material centre.
                    ReDim .udtVchItemMCBinRef(0)
                    .udtVchItemMCBinRef(0).SrNo = 1
                    .udtVchItemMCBinRef(0).GridSrNo = .SrNo
                    .udtVchItemMCBinRef(0).MCCode = .MatCentCode
                    ' TargetBin and Bin both hold the default bin of the row's material centre.
                    .udtVchItemMCBinRef(0).TargetBin = C_MS.MasterMC2BinDefCode(.MatCentCode)
                    .udtVchItemMCBinRef(0).Bin = .udtVchItemMCBinRef(0).TargetBin
                    ' A delivery note (type 11) row of 5 gives a bin quantity of -5. A sale (type
                    ' 3) row of 5 gives +5.
                    .udtVchItemMCBinRef(0).MainQty = .MainQty * BinSign
                    .udtVchItemMCBinRef(0).AltQty = .AltQty * BinSign
                    .udtVchItemMCBinRef(0).SubQty = .SubQty * BinSign
                    .udtVchItemMCBinRef(0).Amount = .Amount * BinSign
                    .udtVchItemMCBinRef(0).NetAmt = .NetAmt * BinSign

                    ' Job work: a material receipt (4) opens a job on the item; a delivery note (11)
                    ' settles open jobs first in, first out when ChBoxFifoJob is ticked, else the jobs
                    ' its source row names.
                    If VchType = 4 Then
                        GetJobIdDetails(iCnt1, udtSaleVchHdr, udtSaleVchHdr.GridInfo(iCnt1), .udtVchItemMCBinRef(0))
                    ElseIf VchType = 11 And ChBoxFifoJob.Checked = True Then
                        AdjustFifoBase(iCnt1, udtSaleVchHdr, udtSaleVchHdr.GridInfo(iCnt1), .udtVchItemMCBinRef(0))
                    ElseIf VchType = 11 Then
                        ' Only the current source row is reread, by VchCode and SrNo, on the
                        ' still-active source connection.
                        Cmd.CommandText = "Select * From Tran2 Where RecType In (2,7) and VchCode=? and SrNo=?"
                        ' The parameter array fills the two ? marks in order: voucher code, then
                        ' source SrNo.
                        AdjustJobIDDetails(Cmd.Execute(Nothing, New Object() {BusyVchCode, RsTran2.Fields("SrNo").Value}), iCnt1, udtSaleVchHdr, udtSaleVchHdr.GridInfo(iCnt1), .udtVchItemMCBinRef(0))
                    End If

                    ' The orders or challans the row is made against, with their target codes.
                    Cmd.CommandText = "Select * From VchItemRef Where VchCode=? and SrNo=? Order By RefCode"
                    Dim RsItemRef As Recordset = Cmd.Execute(Nothing, New Object() {BusyVchCode, RsTran2.Fields("SrNo").Value})
                    ' ReDim to RecordCount makes one slot more than there are references, so the
                    ' last slot stays empty. A row with no references still gets one empty slot.
                    ReDim .udtVchItemRef(RsItemRef.RecordCount)
                    Dim RefRow As Integer = 0
                    While Not RsItemRef.EOF
                        .udtVchItemRef(RefRow).SrNo = RefRow + 1
                        .udtVchItemRef(RefRow).RefNo = GetFieldval(RsItemRef.Fields("RefNo").Value).Trim
                        .udtVchItemRef(RefRow).RecType = RsItemRef.Fields("RecType").Value
                        .udtVchItemRef(RefRow).AdjRecType = RsItemRef.Fields("AdjRecType").Value
                        ' The order or challan is looked up in the target by reference number,
                        ' item and adjust type. RefCode is 0 when none matches.
                        .udtVchItemRef(RefRow).RefCode = getOrderChallanRefCode(.ItemCode, .udtVchItemRef(RefRow).RefNo, .udtVchItemRef(RefRow).RecType, .udtVchItemRef(RefRow).AdjRecType)
                        .udtVchItemRef(RefRow).MainQty = GetDoubleValue(RsItemRef.Fields("Value1").Value)
                        .udtVchItemRef(RefRow).AltQty = GetDoubleValue(RsItemRef.Fields("Value2").Value)
                        RefRow = RefRow + 1
                        RsItemRef.MoveNext()
                    End While
                End With
                iCnt1 = iCnt1 + 1
                RsTran2.MoveNext()
            End While
            ' ItemCount keeps the item row total after iCnt1 is reused, for the regeneration test
            ' and the job-detail inserts.
            ItemCount = iCnt1

            ' Bill sundries are the RecType 3 rows, renumbered 1, 2, 3.
            Cmd.CommandText = "Select * From Tran2 Where RecType=3 and VchCode=? Order by SrNo"
            RsTran2 = Cmd.Execute(Nothing, BusyVchCode)
            iCnt1 = 0
            While Not RsTran2.EOF
                With udtSaleVchHdr.GridBSInfo(iCnt1)
                    .SrNo = iCnt1 + 1
                    ' The name is fetched before the code, so the error message can still show it
                    ' if the master is missing.
                    .BSundryName = Publicvariables.BusyMasterCode2Name(RsTran2.Fields("MasterCode1").Value.ToString)
                    .BSCode = CreateMasterAuto(RsTran2.Fields("MasterCode1").Value, BusyMasterTypeEnum.BillSundry)
                    If .BSCode = 0 Then
                        ErrorMsg = "Bill Sundry Master Not Found At SrNo " & iCnt1 + 1 & " (Name : " & .BSundryName & ")"
                        GoTo FormatError
                    End If
                    ' The bill sundry master in the target supplies the type, the fed-as setting
                    ' and the posting heads.
                    Dim udtBSM As DEN21.ExternalVoucherUDT.udtMasterBillSundry = C_Addon.LoadBSundryMaster(.BSCode)
                    ' Value1 is the percentage, Value2 the base and Value3 the amount.
                    .Percentage = RsTran2.Fields("Value1").Value
                    .Calculate = RsTran2.Fields("Value2").Value
                    .Amount = RsTran2.Fields("Value3").Value
                    .V1 = .Amount
                    .BS_MultiCurrency = .Amount
                    .BS_CurrCode = udtSaleVchHdr.CurrencyCode
                    .BS_CurrRate = udtSaleVchHdr.CurrencyRate
                    .BSType = udtBSM.Type
                    .BSPerRs = udtBSM.BSFedAs
                    If SaleSide = True Then
                        .AccountPost = udtBSM.SaleAccHeadPost
                        .AccountPartyPost = udtBSM.SalePartyHeadPost
                    Else
                        .AccountPost = udtBSM.PurAccHeadPost
                        .AccountPartyPost = udtBSM.PurPartyHeadPost
                    End If
                    .BS_NonAffectiveNature = TranModule.EnumBSNonAffectiveNature.Normal
                End With
                iCnt1 = iCnt1 + 1
                RsTran2.MoveNext()
            End While

            ' Bill references (Tran3 RecType 1) are kept for a party billed bill by bill. Method 2
            ' settles a bill, which takes the target's reference code of that bill.
            If IsBillByBillEnable(udtSaleVchHdr.Party) = True Then
                Cmd.CommandText = "Select * From Tran3 Where RecType=1 and VchCode=? Order By SrNo"
                Dim RsRef As Recordset = Cmd.Execute(Nothing, BusyVchCode)
                ' As with item references, RecordCount plus one slots are made and the last stays
                ' empty.
                ReDim udtSaleVchHdr.udtMasterOpnDetails(RsRef.RecordCount)
                iCnt1 = 0
                While Not RsRef.EOF
                    With udtSaleVchHdr.udtMasterOpnDetails(iCnt1)
                        .SrNo = iCnt1 + 1
                        .MasterCode = udtSaleVchHdr.Party
                        .RefNo = GetFieldval(RsRef.Fields("No").Value).Trim
                        .Method = "New Ref."
                        If RsRef.Fields("Method").Value = 2 Then
                            .Method = "Adj. Ref."
                            ' getRefCode returns 0 when the target has no opening reference of
                            ' that number for the party.
                            .RefCode = getRefCode(.MasterCode, .RefNo)
                        End If
                        .Dated = udtSaleVchHdr.VchDate
                        .DueDate = RsRef.Fields("DueDate").Value
                        ' The source keeps a debit negative: -1000 gives Amount 1000, a debit.
                        .Amount = RsRef.Fields("Value1").Value * -1
                        ' A zero amount falls to the credit branch with CreditAmt 0. Source Value1
                        ' 250 gives Amount -250, a credit of 250.
                        If .Amount > 0 Then
                            .DC_Nature = DEN21.DrCr_Enum.Dr
                            .DebitAmt = .Amount
                        Else
                            .DC_Nature = DEN21.DrCr_Enum.Cr
                            .CreditAmt = .Amount * -1
                        End If
                        .Narration = GetFieldval(RsRef.Fields("Narration").Value)
                        .CurrencyCode = udtSaleVchHdr.CurrencyCode
                        .CurrencyRate = udtSaleVchHdr.CurrencyRate
                    End With
                    iCnt1 = iCnt1 + 1
                    RsRef.MoveNext()
                End While
            End If

            ' Progress posts ReportProgress calls to the synchronization context current when it
            ' is created, here the form's thread.
            Dim ProgressHandler As New Progress(Of Integer)(AddressOf ReportProgress)
            ' The returned code is the target voucher's. VchCode holds the code from the duplicate
            ' check when one matched.
            Dim NewVchCode As Long = objIVouchers.SaveInvVoucher(udtSaleVchHdr, VchType, ProgressHandler, udtSaleVchHdr.VchCode, "", (CompInfo.BooksFrom), False, False, CompInfo.BooksFrom, True)
            ' Regeneration runs only when the voucher has item rows and CheckReGen is unticked.
            If ItemCount > 0 And CheckReGen.Checked = False Then C_Addon.AfterSaveRegenerate(NewVchCode, VchType, udtSaleVchHdr)

            ' The jobs a material receipt opens are kept in the tool log, where AdjustFifoBase
            ' finds them.
            If VchType = 4 Then
                Cmd.ActiveConnection = MyAtConn
                ' One row is written per item, each with Method 1, keyed by the new voucher code
                ' and holding the job id and the main and alternate quantities.
                Cmd.CommandText = "Insert Into VchJobDetails (RefCode,Method,MasterCode1,JobID,V1,V2) Values (?,1,?,?,?,?)"
                ' With no item rows, the loop runs zero times.
                For iCnt1 = 0 To ItemCount - 1
                    Cmd.Execute(Nothing, New Object() {NewVchCode, udtSaleVchHdr.GridInfo(iCnt1).ItemCode, udtSaleVchHdr.JobworkID, udtSaleVchHdr.GridInfo(iCnt1).MainQty, udtSaleVchHdr.GridInfo(iCnt1).AltQty})
                Next
            End If

            ' The source voucher is marked by copying Stamp into D1 once it is saved.
            Cmd.ActiveConnection = BusyConn
            ' Any error before this line leaves the source voucher unmarked, so it is not stamped
            ' unless the save returned.
            Cmd.CommandText = "Update Tran1 Set D1=Stamp Where VchCode=?"
            Cmd.Execute(Nothing, BusyVchCode)
            ' Success is recorded in SaveLog's list and table and in the error-log file, with the
            ' padded voucher number.
            SaveLog(P_VchName, udtSaleVchHdr.VchDate, udtSaleVchHdr.Vchno, "Voucher Save Successfully !")
            Publicvariables.SaveErrorToErrorLogFile(CurrentRunningPosition, Trim(RS.Fields("VchNo").Value), Trim(RS.Fields("Date").Value), "Voucher Save Successfully !", "")
        Catch ex As Exception
            ' The Catch logs the formatted details to the file and the full exception text to
            ' SaveLog. RS is read again here for the number and date.
            Publicvariables.SaveErrorToErrorLogFile(CurrentRunningPosition, Trim(RS.Fields("VchNo").Value), Trim(RS.Fields("Date").Value), GetErrorDetails(ex), "")
            SaveLog(P_VchName, udtSaleVchHdr.VchDate, udtSaleVchHdr.Vchno, ex.ToString)
        End Try
        ' Exit Sub keeps the success and Catch paths from falling into FormatError, so only a GoTo
        ' reaches the label.
        Exit Sub
' Reached by GoTo from a failed series, material centre, currency or master lookup: the voucher is
' logged and not saved.
FormatError:
        ' SaveLog records whatever header fields were set before the failure, such as the padded
        ' number.
        Publicvariables.SaveErrorToErrorLogFile(CurrentRunningPosition, Trim(RS.Fields("VchNo").Value), Trim(RS.Fields("Date").Value), ErrorMsg, "")
        SaveLog(P_VchName, udtSaleVchHdr.VchDate, udtSaleVchHdr.Vchno, ErrorMsg)
    End Sub

End Class
