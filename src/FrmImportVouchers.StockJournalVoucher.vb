' Turns one source voucher, given as an ADO Recordset row, into an inventory voucher structure and
' saves it with SaveInvVoucher. The header comes first: codes are resolved to names and back to
' local codes, missing cost centres can be created automatically, and an ExternalVchId lookup
' decides whether the voucher is skipped, overwritten or saved as new. Detail tables are then read
' over BusyConn into three grids: produced lines, consumed lines and bill sundries. Each item line
' also gathers its GST, description, parameter, serial and batch rows. Any validation failure
' jumps to the FormatError label, which logs and returns without saving. After a save the source
' Tran1 row is stamped and both logs are written.
Imports System.Data.SqlClient
Imports System.Security.Permissions
Imports ADODB
Imports System.Data.OleDb

Partial Public Class FrmImportVouchers
    Inherits Form

    ''' <summary>
    ''' RS must be positioned on the source header row, because every RS.Fields read below,
    ''' including those in the Catch and FormatError paths, uses that current row. P_VchName is only
    ''' passed to SaveLog. Nothing is returned: success, skip or failure is reported only through
    ''' SaveTextFile, SaveLog and SaveErrorToErrorLogFile.
    ''' </summary>
    Private Sub SaveStockJournalVoucher(ByVal RS As Recordset, ByVal P_VchName As String)
        Dim iCnt1 As Integer
        ' Used only once, at the end, to call SaveInvVoucher with the fully built header.
        Dim objIVouchers As New DEN21.InventryVoucherUDT
        ' Each GoTo FormatError sets this first, so the label always has a message to log.
        Dim ErrorMsg As String = ""
        ' Supplies parameter-group settings and converts parameter names to codes for the item
        ' parameter rows of both item grids.
        Dim ObjMasterConfig As New DEN21.MasterConfig
        Dim VchType As Integer
        Dim SeriesName As String
        ' Ends True only when both the produced and the consumed grids are empty. It then
        ' suppresses AfterSaveRegenerate after the save.
        Dim NoItems As Boolean

        ' Every section below fills this single header. It is passed to SaveInvVoucher and, when
        ' lines exist, to AfterSaveRegenerate.
        Dim udtSaleVchHdr As New DEN21.InventryVoucherUDT.TranSaleVchHeaderDetails

        Try

            Dim ExternalVchId As String = ""
            ' Builds the key that identifies this source voucher in the target Tran1 table:
            ' prefix, type, number and source code joined by slashes. With prefix P, type 8,
            ' number " 15 " and source code 302, the key is P/8/15/302. The duplicate check below
            ' matches on exactly this text, so changing the format would stop earlier imports from
            ' being recognised.
            ExternalVchId = Publicvariables.ExternalVchId & "/" & RS.Fields("VchType").Value.ToString.Trim & "/" & _
                            RS.Fields("VchNo").Value.ToString.Trim & "/" & RS.Fields("VchCode").Value.ToString.Trim

            ' The implicit string-to-Integer conversion throws on non-numeric text, which sends
            ' the whole voucher to the Catch block.
            VchType = RS.Fields("VchType").Value.ToString.Trim

            ' PadLeft(20) right-aligns the number in 20 characters: "15" becomes 18 spaces
            ' followed by "15". Longer numbers are left as they are here.
            udtSaleVchHdr.Vchno = RS.Fields("VchNo").Value.ToString.Trim.PadLeft(20)
            ' AutoVchNo and VchCode start at 0, which marks a new voucher. They are replaced from
            ' Tran1 when the ExternalVchId lookup finds an earlier import.
            udtSaleVchHdr.AutoVchNo = 0
            udtSaleVchHdr.VchType = RS.Fields("VchType").Value.ToString.Trim

            ' The date is kept as the field's string form and copied into VchDualDate. Each grid
            ' line later copies the same value.
            udtSaleVchHdr.VchDate = RS.Fields("Date").Value.ToString
            udtSaleVchHdr.VchDualDate = udtSaleVchHdr.VchDate
            udtSaleVchHdr.VchCode = 0
            udtSaleVchHdr.ExternalVchId = ExternalVchId
            ' The series name comes from the source series code. Microsoft.VisualBasic.Right then
            ' drops its first two characters, so "ABMain" becomes "Main". A name shorter than two
            ' characters gives Right a negative length, which throws and ends in the Catch block.
            SeriesName = Publicvariables.BusyMasterCode2Name(RS.Fields("VchSeriesCode").Value.ToString)
            SeriesName = Microsoft.VisualBasic.Right(SeriesName, SeriesName.Length - 2)


            ' The base-currency amount string is converted implicitly. An empty or non-numeric
            ' value throws into the Catch block.
            udtSaleVchHdr.VchNetAmt = RS.Fields("VchAmtBaseCur").Value.ToString

            ' A result of 0 means the series name was not matched. The validation block below
            ' turns that into a "Voucher Series Not Found" error.
            udtSaleVchHdr.SeriesCode = C_MS.MasterSeriesName2Code(SeriesName, VchType)
            udtSaleVchHdr.VchType = RS.Fields("VchType").Value.ToString.Trim

            ' Voucher type 8 reads the two sides from different columns from every other type. For
            ' type 8 the material centre comes from CM1 and the other side from MasterCode1.
            ' Otherwise the material centre is MasterCode1 and the other side is MasterCode2. The
            ' auto-create block and the type 8 branch of the produced-line parameter code follow
            ' the same split.
            If VchType = 8 Then
                udtSaleVchHdr.MatCentName = Publicvariables.BusyMasterCode2Name(RS.Fields("CM1").Value.ToString)
                udtSaleVchHdr.PartyName = Publicvariables.BusyMasterCode2Name(RS.Fields("MasterCode1").Value.ToString)
            Else
                udtSaleVchHdr.PartyName = Publicvariables.BusyMasterCode2Name(RS.Fields("MasterCode2").Value.ToString)
                udtSaleVchHdr.MatCentName = Publicvariables.BusyMasterCode2Name(RS.Fields("MasterCode1").Value.ToString)
            End If

            ' Party and MatCent are both resolved as cost centres, so the "party" here is a second
            ' cost centre. The code treats 0 as not found.
            udtSaleVchHdr.Party = C_MS.MasterName2Code(udtSaleVchHdr.PartyName, BusyMasterTypeEnum.CostCenters)
            udtSaleVchHdr.MatCent = C_MS.MasterName2Code(udtSaleVchHdr.MatCentName, BusyMasterTypeEnum.CostCenters)
            udtSaleVchHdr.SalePurType = 0

            ' Only import type 3 creates a missing cost centre. CreateMasterAuto receives the same
            ' source column chosen above and its return value becomes the code. For other import
            ' types the code stays 0 and the validation block reports it, unless item-level
            ' material centres are enabled.
            If udtSaleVchHdr.MatCent = 0 And P_ImportType = 3 Then
                If VchType = 8 Then
                    udtSaleVchHdr.MatCent = CreateMasterAuto(RS.Fields("CM1").Value.ToString, BusyMasterTypeEnum.CostCenters)
                Else
                    udtSaleVchHdr.MatCent = CreateMasterAuto(RS.Fields("MasterCode1").Value.ToString, BusyMasterTypeEnum.CostCenters)
                End If

            End If

            ' Same auto-create rule for the second cost centre, again picking the source column by
            ' voucher type so it stays consistent with the name lookup above.
            If udtSaleVchHdr.Party = 0 And P_ImportType = 3 Then
                If VchType = 8 Then
                    udtSaleVchHdr.Party = CreateMasterAuto(RS.Fields("MasterCode1").Value.ToString, BusyMasterTypeEnum.CostCenters)
                Else
                    udtSaleVchHdr.Party = CreateMasterAuto(RS.Fields("MasterCode2").Value.ToString, BusyMasterTypeEnum.CostCenters)
                End If
            End If

            Dim mRdoTran As New Recordset
            Dim NewVchCode As Long = 0
            mRdoTran.CursorLocation = CursorLocationEnum.adUseClient

            ' Finds an earlier import of this voucher by its ExternalVchId. Single quotes are
            ' doubled so an apostrophe in the voucher number cannot end the SQL literal early.
            ' Len(ExternalVchId)>0 excludes rows that never had an external id.
            Dim mSqlStr As String = "Select VchCode,VchNo,AutoVchNo From Tran1  Where  Len(ExternalVchId)>0 and " &
                                    " ExternalVchId ='" & ExternalVchId.Replace("'", "''") & "'  "
            mRdoTran = C_EQ.RunSqlQueryReturn(mSqlStr, 1)

            ' An earlier import exists. With RadioButton2 checked the voucher is logged as already
            ' existing and the method returns without saving. Otherwise the earlier VchCode,
            ' number and AutoVchNo are copied into the header, so the save below targets that
            ' existing voucher instead of adding a new one.
            If mRdoTran.RecordCount > 0 Then
                NewVchCode = mRdoTran.Fields("VchCode").Value
                If RadioButton2.Checked = True Then
                    SaveTextFile("Progress", vbNewLine & Now & vbTab & "Voucher Already Exist " & vbTab & "VchNo " & udtSaleVchHdr.Vchno & vbTab & "Date " & udtSaleVchHdr.VchDate)

                    Exit Sub
                End If
                udtSaleVchHdr.VchCode = NewVchCode
                ' PadLeft(20) followed by Left(...,20) always yields exactly 20 characters. "A1"
                ' becomes 18 spaces followed by "A1", and a 22-character number is cut to its
                ' first 20.
                udtSaleVchHdr.Vchno = Microsoft.VisualBasic.Left(mRdoTran.Fields("VchNo").Value.ToString.Trim.PadLeft(20), 20)
                udtSaleVchHdr.AutoVchNo = mRdoTran.Fields("AutoVchNo").Value.ToString
            End If

            Dim PartyAccountFromTax As Boolean = False
            If (VchType = 11 Or VchType = 4) And udtSaleVchHdr.SalePurType = 0 Then PartyAccountFromTax = True
            ' Checks run in this order and only the first failure is reported. The series is
            ' always required. The material centre and party checks apply only when item-level
            ' material centres are off, because each line then gets its own centre inside the
            ' produced-line loop.
            If udtSaleVchHdr.SeriesCode = 0 Then
                ErrorMsg = "Voucher Series Not Found  (Name : " & SeriesName & ")"
                GoTo FormatError
            ElseIf udtSaleVchHdr.MatCent = 0 And UdtInvConfig.udtInvMultiGodownDet.EnableItemLevelMC = False Then
                ErrorMsg = "Material Center Not Found  (Name : " & udtSaleVchHdr.MatCentName & ")"
                GoTo FormatError
            ElseIf udtSaleVchHdr.Party = 0 And UdtInvConfig.udtInvMultiGodownDet.EnableItemLevelMC = False Then
                ErrorMsg = "Material Center Not Found  (Name : " & udtSaleVchHdr.PartyName & ")"
                GoTo FormatError
            End If

            ' Currency and Rectype fields from here down are fixed defaults or derived values, not
            ' copied from the source row. The currency code is set again further down.
            udtSaleVchHdr.Currency = 0

            ' Creation and printing stamps use the import time, not the source voucher's time.
            ' User, approver and auditor are all the current DollarUserName.
            udtSaleVchHdr.CreationTime = Now
            udtSaleVchHdr.CreationDate = Now

            udtSaleVchHdr.UserName = Publicvariables.DollarUserName
            udtSaleVchHdr.PrintingTime = Now
            udtSaleVchHdr.PrintingDate = Now
            udtSaleVchHdr.ApprovedBy = Publicvariables.DollarUserName
            udtSaleVchHdr.AuditBy = Publicvariables.DollarUserName

            udtSaleVchHdr.CurrencyFact = 0
            udtSaleVchHdr.CurrencySymbol = 1


            ' The voucher is marked as having a voucher-wide material centre even when item-level
            ' centres are enabled. JobCardProcess is set to a fixed constant.
            udtSaleVchHdr.VchWiseMC = True
            udtSaleVchHdr.JobCardProcess = 1443
            udtSaleVchHdr.PreparationDate = Now
            udtSaleVchHdr.PreparationTime = Now
            ' CDate on the source date throws on unparsable text, which ends in the Catch block.
            udtSaleVchHdr.NepaliDate = SetRomanDate_2_NepaliDate(CDate(RS.Fields("Date").Value))
            ' In VB, & binds more loosely than +, so the addition happens first. A financial year
            ' beginning in year Y gives the text "Y-(Y+1)".
            udtSaleVchHdr.NepaliFY = Year(CompInfo.FYBegin) & "-" & Year(CompInfo.FYBegin) + 1
            Dim Rectype As String
            Dim AdjRectype As String
            ' Types 4 and 11 use the "NRGP - Non Returnable Goods" record type, and every other
            ' type uses "Fixed Mode". The adjustment type is "Direct" in all three branches.
            ' GetVchRectypeID receives these strings, so their wording must match what it looks
            ' up.
            If VchType = 4 Then
                Rectype = "NRGP - Non Returnable Goods"
                AdjRectype = "Direct"
            ElseIf VchType = 11 Then

                Rectype = "NRGP - Non Returnable Goods"
                AdjRectype = "Direct"

            Else
                Rectype = "Fixed Mode"
                AdjRectype = "Direct"
            End If

            Dim udtVchTypeID As TranModule.udtRectypeID = TranModule.GetVchRectypeID(VchType, Rectype, AdjRectype)

            ' Both IDs returned by GetVchRectypeID go onto the header.
            udtSaleVchHdr.Rectype = udtVchTypeID.newRectypeID
            udtSaleVchHdr.RectypeAdjustID = udtVchTypeID.AdjRectypeID

            ' Only the "Fixed Mode" branch explicitly clears the material issue/receipt type. For
            ' types 4 and 11 it keeps whatever the header already held.
            If Rectype = "Fixed Mode" Then udtSaleVchHdr.MatIssRecType = TranModule.EnumVchMatIssueRecType.None


            ' Default currency is a fixed code with rate 1. A CM5 value that Val reads as greater
            ' than 0 switches to the named currency and the source conversion rate. Val returns 0
            ' for blank or non-numeric text, which keeps the default.
            udtSaleVchHdr.CurrencyCode = 1391
            udtSaleVchHdr.CurrencyRate = 1
            If Val(RS.Fields("CM5").Value.ToString) > 0 Then
                udtSaleVchHdr.CurrencyCode = C_MS.MasterName2Code(Publicvariables.BusyMasterCode2Name(RS.Fields("CM5").Value.ToString), DEN21.enm_Masters.Currency)
                udtSaleVchHdr.CurrencyRate = RS.Fields("CurConRate").Value.ToString

                ' A CM5 code whose name has no local currency master stops the import with an
                ' error, rather than silently falling back to the default currency.
                If udtSaleVchHdr.CurrencyCode = 0 Then
                    ErrorMsg = "Currency Master Not Found  (Name : " & Publicvariables.BusyMasterCode2Name(RS.Fields("CM5").Value.ToString) & ")"
                    GoTo FormatError
                End If
            End If
            ' OFld has 21 slots (0 to 20). The loop below fills slots 0 to 19 from OF1 to OF20.
            Dim OFld(20) As String

            ReDim OFld(20)

            ' Each grid is first emptied with ReDim (-1) and then grown with ReDim Preserve (999).
            ' The result is 1000 default slots per grid, so a voucher can carry at most 1000 lines
            ' of each kind. One more line would raise an index error and end in the Catch block.
            udtSaleVchHdr.GridAccInfo = Nothing
            ReDim udtSaleVchHdr.GridInfoConsumed(-1)

            ReDim Preserve udtSaleVchHdr.GridInfoConsumed(999)


            ReDim udtSaleVchHdr.GridInfo(-1)

            ReDim Preserve udtSaleVchHdr.GridInfo(999)

            ReDim udtSaleVchHdr.GridBSInfo(-1)
            ReDim Preserve udtSaleVchHdr.GridBSInfo(999)


            ReDim udtSaleVchHdr.GridInfoWorkOrder(-1)
            ReDim Preserve udtSaleVchHdr.GridInfoWorkOrder(999)
            ReDim udtSaleVchHdr.GridBSInfo(-1)
            ReDim Preserve udtSaleVchHdr.GridBSInfo(999)

            Dim mRdoTemp As New Recordset
            ' A client-side cursor gives ADO an accurate RecordCount, which the check below
            ' depends on. A server-side dynamic cursor can report -1.
            mRdoTemp.CursorLocation = CursorLocationEnum.adUseClient
            Dim i As Integer = 0
            mRdoTemp.Open("Select * From VchOtherInfo  Where VchCode=" & RS.Fields("VchCode").Value.ToString, BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)

            ' Only the first VchOtherInfo row is read. When none exists, OFld, transport details
            ' and narrations are all left at their defaults.
            If mRdoTemp.RecordCount > 0 Then
                i = 0
                For iCnt1 = 0 To 19
                    OFld(i) = mRdoTemp.Fields("OF" & i + 1).Value
                    i = i + 1
                Next
                udtSaleVchHdr.OFld = OFld


                ' Transport is turned on whenever an other-info row exists, even if its fields are
                ' empty.
                udtSaleVchHdr.udtTranport.EnableTransport = True
                udtSaleVchHdr.udtTranport.TransportName = mRdoTemp.Fields("Transport").Value.ToString
                udtSaleVchHdr.udtTranport.Vechile = mRdoTemp.Fields("VehicleNo").Value.ToString
                udtSaleVchHdr.udtTranport.GrNo = mRdoTemp.Fields("GrNO").Value.ToString
                udtSaleVchHdr.udtTranport.PinNo = mRdoTemp.Fields("PinCode").Value.ToString
                udtSaleVchHdr.udtTranport.EWayBillDate = mRdoTemp.Fields("EWayBillDate").Value.ToString

                ' Both narrations are cut to their first 80 characters.
                udtSaleVchHdr.Narr1 = Microsoft.VisualBasic.Left(mRdoTemp.Fields("Narration1").Value.ToString, 80)
                udtSaleVchHdr.Narr2 = Microsoft.VisualBasic.Left(mRdoTemp.Fields("Narration2").Value.ToString, 80)

                CreateMasterGeneralAuto(mRdoTemp.Fields("Transport").Value, 70)
            End If


            Dim RsTran2 As New Recordset

            ' Tran2 rows with RecType 2 or 7 and SrNo below 1000 form the produced grid, ordered
            ' by SrNo. Rows at higher serials are read separately below into the consumed grid.
            RsTran2.Open("Select * From Tran2  Where RecType In (2,7) and SrNo<1000 and VchCode=" & RS.Fields("VchCode").Value.ToString & " Order by Srno", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
            ' iCnt1 now counts produced lines. It is both the GridInfo index and, plus one, the
            ' line's SrNo.
            iCnt1 = 0

            While Not RsTran2.EOF
                ' Lines are renumbered 1, 2, 3… from the loop counter rather than taken from the
                ' source SrNo. The GST, description and parameter lookups key on this number, so
                ' the nth row read here is paired with the source detail rows of item serial n.
                udtSaleVchHdr.GridInfo(iCnt1).SrNo = iCnt1 + 1

                ' An unknown item name aborts the whole voucher through FormatError. Nothing is
                ' saved, even for lines already built.
                udtSaleVchHdr.GridInfo(iCnt1).ItemCode = C_MS.MasterName2Code(Publicvariables.BusyMasterCode2Name(RsTran2.Fields("MasterCode1").Value.ToString), BusyMasterTypeEnum.Items)
                If udtSaleVchHdr.GridInfo(iCnt1).ItemCode = 0 Then
                    ErrorMsg = "Item Master Not Found At SrNo " & iCnt1 + 1 & " (Name : " & Publicvariables.BusyMasterCode2Name(RsTran2.Fields("MasterCode1").Value.ToString) & ")"
                    GoTo FormatError
                End If

                udtSaleVchHdr.GridInfo(iCnt1).VchType = udtSaleVchHdr.VchType
                udtSaleVchHdr.GridInfo(iCnt1).VchDate = udtSaleVchHdr.VchDate
                udtSaleVchHdr.GridInfo(iCnt1).VchDualDate = udtSaleVchHdr.VchDate

                udtSaleVchHdr.GridInfo(iCnt1).Vchno = udtSaleVchHdr.Vchno
                udtSaleVchHdr.GridInfo(iCnt1).MatCentCode = udtSaleVchHdr.MatCent
                ' With item-level material centres on, the line's centre comes from its own
                ' MasterCode2 through CreateMasterAuto, replacing the header centre just assigned.
                ' This happens whatever the import type.
                If UdtInvConfig.udtInvMultiGodownDet.EnableItemLevelMC = True Then
                    udtSaleVchHdr.GridInfo(iCnt1).MatCentCode = CreateMasterAuto(RsTran2.Fields("MasterCode2").Value.ToString, BusyMasterTypeEnum.CostCenters)

                End If

                udtSaleVchHdr.GridInfo(iCnt1).PartyCode = 0

                Dim udtItem As DEN21.NewMasterService.udtMasterItem
                ' The item master supplies the unit names, conversion factors and conversion types
                ' copied below.
                udtItem = C_NMS.LoadItemInfo_Vch(udtSaleVchHdr.GridInfo(iCnt1).ItemCode)

                udtSaleVchHdr.GridInfo(iCnt1).MainUnit = udtItem.MainUnit
                udtSaleVchHdr.GridInfo(iCnt1).AltUnit = udtItem.AltUnit
                udtSaleVchHdr.GridInfo(iCnt1).SubUnit = udtItem.SubUnit
                udtSaleVchHdr.GridInfo(iCnt1).ConFAU = udtItem.AltConFact

                udtSaleVchHdr.GridInfo(iCnt1).ItemName = udtItem.Name
                udtSaleVchHdr.GridInfo(iCnt1).MatCentName = udtSaleVchHdr.MatCentName

                udtSaleVchHdr.GridInfo(iCnt1).PerUnitSelectionName = udtItem.MainUnit
                ' The unit comes from the line's CM3 code through CreateMasterAuto as a Unit
                ' master. The returned value is used as both the grid tag and the per-unit
                ' selection.
                udtSaleVchHdr.GridInfo(iCnt1).GrdTag_UnitName = CreateMasterAuto(RsTran2.Fields("CM3").Value.ToString, DEN21.enm_Masters.Unit)
                udtSaleVchHdr.GridInfo(iCnt1).PerUnitSelection = udtSaleVchHdr.GridInfo(iCnt1).GrdTag_UnitName
                udtSaleVchHdr.GridInfo(iCnt1).ConFTypeAU = udtItem.AltConType
                udtSaleVchHdr.GridInfo(iCnt1).ConFSU = udtItem.SubConFact

                udtSaleVchHdr.GridInfo(iCnt1).ConFTypeSU = udtItem.subConType

                ' Types 9, 10 and 11 flip the sign of both quantities: a source Value1 of "-5"
                ' becomes MainQty 5. Other types keep the source sign. The strings are converted
                ' implicitly, so non-numeric text throws.
                If VchType = 9 Or VchType = 10 Or VchType = 11 Then

                    udtSaleVchHdr.GridInfo(iCnt1).MainQty = RsTran2.Fields("Value1").Value.ToString * -1
                    udtSaleVchHdr.GridInfo(iCnt1).AltQty = RsTran2.Fields("Value2").Value.ToString * -1
                Else
                    udtSaleVchHdr.GridInfo(iCnt1).MainQty = RsTran2.Fields("Value1").Value.ToString
                    udtSaleVchHdr.GridInfo(iCnt1).AltQty = RsTran2.Fields("Value2").Value.ToString
                End If

                ' The sub quantity mirrors the alternate quantity. With no free quantity, the
                ' "plus free" and billed quantities all equal the plain ones.
                udtSaleVchHdr.GridInfo(iCnt1).SubQty = udtSaleVchHdr.GridInfo(iCnt1).AltQty

                udtSaleVchHdr.GridInfo(iCnt1).MainQtyPlusFreeQty = udtSaleVchHdr.GridInfo(iCnt1).MainQty
                udtSaleVchHdr.GridInfo(iCnt1).AltQtyPlusFreeQty = udtSaleVchHdr.GridInfo(iCnt1).AltQty
                udtSaleVchHdr.GridInfo(iCnt1).SubQtyPlusFreeQty = udtSaleVchHdr.GridInfo(iCnt1).SubQty

                udtSaleVchHdr.GridInfo(iCnt1).BillMainQty = udtSaleVchHdr.GridInfo(iCnt1).MainQty
                udtSaleVchHdr.GridInfo(iCnt1).BillAltQty = udtSaleVchHdr.GridInfo(iCnt1).AltQty
                udtSaleVchHdr.GridInfo(iCnt1).BillSubQty = udtSaleVchHdr.GridInfo(iCnt1).SubQty


                ' Source columns map as follows: D4 to list price and rate, D3 to alternate and
                ' sub prices, D2 to net main price, and D5 to amount, pre-tax amount and net
                ' amount.
                udtSaleVchHdr.GridInfo(iCnt1).ListPrice = RsTran2.Fields("D4").Value.ToString

                udtSaleVchHdr.GridInfo(iCnt1).ListPriceMU = udtSaleVchHdr.GridInfo(iCnt1).ListPrice
                udtSaleVchHdr.GridInfo(iCnt1).ListPriceAU = RsTran2.Fields("D3").Value.ToString
                udtSaleVchHdr.GridInfo(iCnt1).ListPriceSU = RsTran2.Fields("D3").Value.ToString
                udtSaleVchHdr.GridInfo(iCnt1).RatePerUnit = RsTran2.Fields("D4").Value.ToString

                udtSaleVchHdr.GridInfo(iCnt1).ListPriceAllUnit = udtSaleVchHdr.GridInfo(iCnt1).RatePerUnit
                udtSaleVchHdr.GridInfo(iCnt1).Price = RsTran2.Fields("D2").Value.ToString
                udtSaleVchHdr.GridInfo(iCnt1).NetPriceMU = udtSaleVchHdr.GridInfo(iCnt1).Price
                udtSaleVchHdr.GridInfo(iCnt1).NetPriceAU = RsTran2.Fields("D3").Value.ToString
                udtSaleVchHdr.GridInfo(iCnt1).NetPriceSU = RsTran2.Fields("D3").Value.ToString

                udtSaleVchHdr.GridInfo(iCnt1).NetPriceAllUnit = udtSaleVchHdr.GridInfo(iCnt1).Price
                udtSaleVchHdr.GridInfo(iCnt1).Amount = RsTran2.Fields("D5").Value.ToString

                udtSaleVchHdr.GridInfo(iCnt1).AmtBeforeTax = RsTran2.Fields("D5").Value.ToString
                udtSaleVchHdr.GridInfo(iCnt1).ItemCostPriceBSundryAdjustment = udtSaleVchHdr.GridInfo(iCnt1).AmtBeforeTax
                udtSaleVchHdr.GridInfo(iCnt1).NetAmt = RsTran2.Fields("D5").Value.ToString

                udtSaleVchHdr.GridInfo(iCnt1).NetAmt_MultiCurr = udtSaleVchHdr.GridInfo(iCnt1).NetAmt

                Dim mRdoGST As New Recordset
                mRdoGST.CursorLocation = CursorLocationEnum.adUseClient

                If mRdoGST.State = ObjectStateEnum.adStateOpen Then mRdoGST.Close()

                ' GST rows are matched by source voucher code and this line's serial (iCnt1+1).
                mRdoGST.Open("Select   * From VchGStSumItemWise Where VchCode=" & RS.Fields("VchCode").Value.ToString & " and ItemSrNo=" & iCnt1 + 1, BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)

                ' When a GST row exists, the pre-tax amount set from D5 above is replaced by the
                ' line's Value3. LocType "1" records IGST from TaxRate and D14. Any other LocType
                ' records CGST and SGST from TaxRate, TaxRate1, D14 and D34.
                If mRdoGST.RecordCount > 0 Then
                    udtSaleVchHdr.GridInfo(iCnt1).AmtBeforeTax = RsTran2.Fields("Value3").Value.ToString
                    udtSaleVchHdr.GridInfo(iCnt1).AmtBeforTax_MultiCurr = udtSaleVchHdr.GridInfo(iCnt1).AmtBeforeTax

                    If mRdoGST.Fields("LocType").Value.ToString = "1" Then
                        udtSaleVchHdr.GridInfo(iCnt1).IGSTPer = mRdoGST.Fields("TaxRate").Value.ToString
                        udtSaleVchHdr.GridInfo(iCnt1).GSTIGST_AMT = RsTran2.Fields("D14").Value.ToString
                    Else
                        udtSaleVchHdr.GridInfo(iCnt1).CGSTPer = mRdoGST.Fields("TaxRate").Value.ToString
                        udtSaleVchHdr.GridInfo(iCnt1).SGSTPer = mRdoGST.Fields("TaxRate1").Value.ToString
                        udtSaleVchHdr.GridInfo(iCnt1).GSTCGST_AMT = RsTran2.Fields("D14").Value.ToString
                        udtSaleVchHdr.GridInfo(iCnt1).GSTSGST_AMT = RsTran2.Fields("D34").Value.ToString

                    End If
                    ' Multi-currency amounts copy the base amounts unchanged. TaxAmt is cleared
                    ' because tax sits only in the GST fields.
                    udtSaleVchHdr.GridInfo(iCnt1).IGSTAmt_MultiCurr = udtSaleVchHdr.GridInfo(iCnt1).GSTIGST_AMT
                    udtSaleVchHdr.GridInfo(iCnt1).CGSTAmt_MultiCurr = udtSaleVchHdr.GridInfo(iCnt1).GSTCGST_AMT
                    udtSaleVchHdr.GridInfo(iCnt1).SGSTAmt_MultiCurr = udtSaleVchHdr.GridInfo(iCnt1).GSTSGST_AMT

                    udtSaleVchHdr.GridInfo(iCnt1).TaxAmt = 0
                End If

                ' These copies run even without a GST row. The rates and amounts then keep their
                ' default values, since the grid slots were freshly sized.
                udtSaleVchHdr.GridInfo(iCnt1).GSTCGST = udtSaleVchHdr.GridInfo(iCnt1).CGSTPer
                udtSaleVchHdr.GridInfo(iCnt1).GSTSGST = udtSaleVchHdr.GridInfo(iCnt1).SGSTPer
                udtSaleVchHdr.GridInfo(iCnt1).GSTIGST = udtSaleVchHdr.GridInfo(iCnt1).IGSTPer

                udtSaleVchHdr.GridInfo(iCnt1).CGSTAmt = udtSaleVchHdr.GridInfo(iCnt1).GSTCGST_AMT
                udtSaleVchHdr.GridInfo(iCnt1).SGSTAmt = udtSaleVchHdr.GridInfo(iCnt1).GSTSGST_AMT
                udtSaleVchHdr.GridInfo(iCnt1).IGSTAmt = udtSaleVchHdr.GridInfo(iCnt1).GSTIGST_AMT

                ' Each line carries the header currency, so every line in a voucher shares one
                ' currency and rate.
                udtSaleVchHdr.GridInfo(iCnt1).CurrencyCode = udtSaleVchHdr.CurrencyCode
                udtSaleVchHdr.GridInfo(iCnt1).CurrencyRate = udtSaleVchHdr.CurrencyRate


                Dim RsItmDesc As New Recordset
                RsItmDesc.CursorLocation = CursorLocationEnum.adUseClient
                If RsItmDesc.State = ObjectStateEnum.adStateOpen Then RsItmDesc.Close()
                ' ItemDesc is matched on this line's serial. When a row is found, its ten
                ' description columns are copied straight across.
                RsItmDesc.Open("Select * From ItemDesc  Where VchCode=" & RS.Fields("VchCode").Value.ToString & " and SrNo=" & iCnt1 + 1, BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic, -1)
                If RsItmDesc.RecordCount > 0 Then
                    udtSaleVchHdr.GridInfo(iCnt1).Desc1 = RsItmDesc.Fields("Desc1").Value
                    udtSaleVchHdr.GridInfo(iCnt1).Desc2 = RsItmDesc.Fields("Desc2").Value
                    udtSaleVchHdr.GridInfo(iCnt1).Desc3 = RsItmDesc.Fields("Desc3").Value
                    udtSaleVchHdr.GridInfo(iCnt1).Desc4 = RsItmDesc.Fields("Desc4").Value
                    udtSaleVchHdr.GridInfo(iCnt1).Desc5 = RsItmDesc.Fields("Desc5").Value
                    udtSaleVchHdr.GridInfo(iCnt1).Desc6 = RsItmDesc.Fields("Desc6").Value
                    udtSaleVchHdr.GridInfo(iCnt1).Desc7 = RsItmDesc.Fields("Desc7").Value
                    udtSaleVchHdr.GridInfo(iCnt1).Desc8 = RsItmDesc.Fields("Desc8").Value
                    udtSaleVchHdr.GridInfo(iCnt1).Desc9 = RsItmDesc.Fields("Desc9").Value
                    udtSaleVchHdr.GridInfo(iCnt1).Desc10 = RsItmDesc.Fields("Desc10").Value
                End If

                ' Each line gets exactly one material-centre/bin entry, at index 0. Its bin is the
                ' default bin of the line's material centre, and Bin and TargetBin are the same.
                Dim NewRow As Integer = 0
                udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef = Nothing
                ReDim udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow)
                udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).SrNo = 1
                udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).GridSrNo = iCnt1 + 1
                udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).MCCode = udtSaleVchHdr.GridInfo(iCnt1).MatCentCode
                udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).TargetBin = C_MS.MasterMC2BinDefCode(udtSaleVchHdr.GridInfo(iCnt1).MatCentCode)
                udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).Bin = udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).TargetBin

                ' For types 9, 10 and 11 the bin entry negates again. A source Value1 of -5 gives
                ' a grid MainQty of 5 but a bin entry MainQty of -5. A D5 of 100 gives a line
                ' Amount of 100 but a bin entry Amount of -100. Other types copy the values
                ' unchanged.
                If VchType = 9 Or VchType = 10 Or VchType = 11 Then
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).MainQty = udtSaleVchHdr.GridInfo(iCnt1).MainQtyPlusFreeQty * -1
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).AltQty = udtSaleVchHdr.GridInfo(iCnt1).AltQtyPlusFreeQty * -1
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).SubQty = udtSaleVchHdr.GridInfo(iCnt1).SubQtyPlusFreeQty * -1

                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).Amount = udtSaleVchHdr.GridInfo(iCnt1).Amount * -1
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).Discount = udtSaleVchHdr.GridInfo(iCnt1).TotalDiscount * -1
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).NetAmt = udtSaleVchHdr.GridInfo(iCnt1).NetAmt * -1
                Else

                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).MainQty = udtSaleVchHdr.GridInfo(iCnt1).MainQtyPlusFreeQty
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).AltQty = udtSaleVchHdr.GridInfo(iCnt1).AltQtyPlusFreeQty
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).SubQty = udtSaleVchHdr.GridInfo(iCnt1).SubQtyPlusFreeQty


                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).Amount = udtSaleVchHdr.GridInfo(iCnt1).Amount
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).Discount = udtSaleVchHdr.GridInfo(iCnt1).TotalDiscount
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).NetAmt = udtSaleVchHdr.GridInfo(iCnt1).NetAmt
                End If

                ' After Nothing, ReDim Preserve (0) creates a one-slot array, so the line always
                ' has a parameter array even with no source rows.
                udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItmParameterRef = Nothing

                ReDim Preserve udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItmParameterRef(0)

                Dim RsItmParamDet As New Recordset
                RsItmParamDet.CursorLocation = CursorLocationEnum.adUseClient
                If RsItmParamDet.State = ObjectStateEnum.adStateOpen Then RsItmParamDet.Close()
                ' RsItmParamDet uses a client cursor, so RecordCount gives the real row count used
                ' to size the array below.
                RsItmParamDet.Open("Select   * From  ItemParamDet Where VchCode=" & RS.Fields("VchCode").Value.ToString & " and VchItemSn=" & iCnt1 + 1 & " Order By SrNo", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                If RsItmParamDet.RecordCount > 0 Then

                    ' Sizing to RecordCount gives RecordCount+1 slots. The loop fills slots 0 to
                    ' n-1 and the last slot keeps default values.
                    ReDim Preserve udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItmParameterRef(RsItmParamDet.RecordCount)

                    Dim Srno As Integer = 0
                    Dim ParaGroupCode As Long = 0
                    Dim ConfigParam1 As Integer = 0
                    Dim ConfigParam2 As Integer = 0
                    Dim ConfigParam3 As Integer = 0

                    If RsItmParamDet.RecordCount > 0 Then
                        ' The three flags and the group code are passed for GetParamGrpConfig to
                        ' fill. If a flag is still 0 afterwards, the raw C1, C2 or C3 text is
                        ' stored as-is. Otherwise MasterParameterName2Code converts the text
                        ' within ParaGroupCode.
                        ObjMasterConfig.GetParamGrpConfig(udtSaleVchHdr.GridInfo(iCnt1).ItemCode, ConfigParam1, ConfigParam2, ConfigParam3, , , ParaGroupCode)
                    End If

                    While Not RsItmParamDet.EOF
                        With udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItmParameterRef(Srno)
                            .ItemSrno = udtSaleVchHdr.GridInfo(iCnt1).SrNo
                            .Srno = Srno + 1
                            .MainQty = RsItmParamDet.Fields("Value1").Value
                            .AltQty = RsItmParamDet.Fields("Value2").Value
                            ' Parameter quantities are always stored as positive values, whatever
                            ' the voucher type.
                            If .MainQty < 0 Then .MainQty = .MainQty * -1
                            If .AltQty < 0 Then .AltQty = .AltQty * -1
                            .SubQty = .AltQty
                            .ItemCode = udtSaleVchHdr.GridInfo(iCnt1).ItemCode
                            ' For type 8 the first master code is the party centre and the second
                            ' is the material centre. Other types use the reverse. The target
                            ' centre is always the second code, and each side gets its own default
                            ' bin.
                            If VchType = 8 Then
                                .MasterCode1 = udtSaleVchHdr.Party
                                .MasterCode2 = udtSaleVchHdr.MatCent
                            Else
                                .MasterCode1 = udtSaleVchHdr.MatCent
                                .MasterCode2 = udtSaleVchHdr.Party
                            End If

                            .SupplierName = udtSaleVchHdr.Party
                            .TargetMcCode = .MasterCode2
                            .BinCode = C_MS.MasterMC2BinDefCode(.MasterCode1)
                            .TargetBinCode = C_MS.MasterMC2BinDefCode(.TargetMcCode)
                            If ConfigParam1 = 0 Then .Para1 = RsItmParamDet.Fields("C1").Value Else .Para1 = ObjMasterConfig.MasterParameterName2Code(RsItmParamDet.Fields("C1").Value, 1, ParaGroupCode)
                            If ConfigParam2 = 0 Then .Para2 = RsItmParamDet.Fields("C2").Value Else .Para2 = ObjMasterConfig.MasterParameterName2Code(RsItmParamDet.Fields("C2").Value, 2, ParaGroupCode)
                            If ConfigParam3 = 0 Then .Para3 = RsItmParamDet.Fields("C3").Value Else .Para3 = ObjMasterConfig.MasterParameterName2Code(RsItmParamDet.Fields("C3").Value, 3, ParaGroupCode)

                            .BCN = RsItmParamDet.Fields("BCN").Value
                            ' The lot number is the trimmed source voucher number. The BCN value
                            ' serves as both tracking ID and tracking number.
                            .LotNo = RS.Fields("VchNo").Value.ToString.Trim


                            .TrackingID = .BCN
                            .TrackingNo = .BCN

                            .MainPrice = RsItmParamDet.Fields("D1").Value

                            .AltPrice = RsItmParamDet.Fields("D2").Value
                            .SubPrice = .AltPrice

                            .ListPrice = .MainPrice
                            ' Amount and V1 are quantity times main price: MainQty 4 at MainPrice
                            ' 2.5 gives 10. V3 and V5 use the alternate and sub price in the same
                            ' way. Amount is then replaced by the source D5 a few lines below.
                            .Amount = .MainQty * .MainPrice

                            .V1 = .MainQty * .MainPrice
                            .V3 = .AltQty * .AltPrice
                            .V4 = .MainPrice
                            .V5 = .SubQty * .SubPrice

                            .MRP = RsItmParamDet.Fields("D3").Value

                            .SalePrice1 = RsItmParamDet.Fields("D4").Value
                            ' A sale price of 0 falls back to the MRP from D3.
                            If .SalePrice1 = 0 Then .SalePrice1 = .MRP

                            .Amount = RsItmParamDet.Fields("D5").Value

                            ' The counter advances inside the With block, so the next row writes
                            ' to the next array slot.
                            Srno = Srno + 1
                            RsItmParamDet.MoveNext()
                        End With

                    End While
                End If

                ' Serial references are rebuilt from scratch for each line, so values from a
                ' previous voucher cannot remain.
                udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef = Nothing

                Dim RsSerialNo As New Recordset
                RsSerialNo.CursorLocation = CursorLocationEnum.adUseClient
                If RsSerialNo.State = ObjectStateEnum.adStateOpen Then RsSerialNo.Close()
                ' Serial rows are matched on the line's SrNo and kept in GridSN order. The client
                ' cursor makes RecordCount usable for sizing.
                RsSerialNo.Open("Select   * From  ItemSerialNo Where VchCode=" & RS.Fields("VchCode").Value.ToString & " and VchItemSN=" & udtSaleVchHdr.GridInfo(iCnt1).SrNo & " Order By GridSN", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                ' Sized to RecordCount, which gives one spare slot. With no serial rows the array
                ' still holds a single default entry.
                ReDim udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(RsSerialNo.RecordCount)
                Dim mSerialCnt As Integer = 0

                While Not RsSerialNo.EOF

                    ' Voucher code, type and number are left blank for the save to fill. Material
                    ' centre and bin come from the line's single bin entry. D1 feeds MainAmount,
                    ' MainPrice, v1 and v5. Value2 feeds both AltUnit and SubUnit.
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).VchCode = 0
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).VchType = 0
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).VchNo = ""
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).Dated = RsSerialNo.Fields("date").Value
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).ItemCode = udtSaleVchHdr.GridInfo(iCnt1).ItemCode
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).MCCode = udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).MCCode
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).BINCode = udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).Bin
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).VchItemSN = RsSerialNo.Fields("VchItemSN").Value
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).GridSN = RsSerialNo.Fields("GridSN").Value
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).MRP = RsSerialNo.Fields("D3").Value
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).MainAfterDiscount = 0
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).MainAmount = RsSerialNo.Fields("D1").Value
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).SerialNum = RsSerialNo.Fields("SerialNo").Value.ToString.Trim
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).MainUnit = RsSerialNo.Fields("Value1").Value
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).AltUnit = RsSerialNo.Fields("Value2").Value
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).SubUnit = RsSerialNo.Fields("Value2").Value
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).MainPrice = RsSerialNo.Fields("D1").Value
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).AltPrice = RsSerialNo.Fields("D2").Value
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).SubPrice = RsSerialNo.Fields("D2").Value
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).v1 = RsSerialNo.Fields("D1").Value
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).v5 = RsSerialNo.Fields("D1").Value
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).Desc1 = RsSerialNo.Fields("C1").Value
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).Desc2 = RsSerialNo.Fields("C2").Value
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).Desc3 = RsSerialNo.Fields("C3").Value
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).Desc4 = RsSerialNo.Fields("C4").Value
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).Desc5 = RsSerialNo.Fields("C5").Value
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).Desc6 = RsSerialNo.Fields("C6").Value
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).Desc7 = RsSerialNo.Fields("C7").Value
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).Desc8 = RsSerialNo.Fields("C8").Value
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).Desc9 = RsSerialNo.Fields("C9").Value
                    udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).Desc10 = RsSerialNo.Fields("C10").Value

                    mSerialCnt = mSerialCnt + 1
                    RsSerialNo.MoveNext()
                End While

                ' Batch references use the same pattern as parameters: one default slot is created
                ' first, then grown to RecordCount+1 slots when Tran3 has rows.
                udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemBatchRef = Nothing
                ReDim Preserve udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemBatchRef(0)

                Dim RsBatch As New Recordset
                RsBatch.CursorLocation = CursorLocationEnum.adUseClient
                If RsBatch.State = ObjectStateEnum.adStateOpen Then RsBatch.Close()
                ' Batch rows are Tran3 rows with RecType 2, matched on the line's SrNo.
                RsBatch.Open("Select   * From  Tran3  Where RecType=2 and  VchCode=" & RS.Fields("VchCode").Value.ToString & " and ItemSrNo=" & udtSaleVchHdr.GridInfo(iCnt1).SrNo & " Order By SrNo", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                If RsBatch.RecordCount > 0 Then

                    ReDim Preserve udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemBatchRef(RsBatch.RecordCount)

                    Dim mBatchmSrno As Integer = 0
                    While Not RsBatch.EOF
                        With udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).udtItemBatchRef(mBatchmSrno)
                            ' Srno is first the counter plus one and is then replaced by the
                            ' source Tran3 SrNo further down. The counter still selects the array
                            ' slot.
                            .ItemSrno = iCnt1 + 1
                            .Srno = mBatchmSrno + 1
                            .Vchtype = VchType
                            .VchNo = udtSaleVchHdr.Vchno

                            ' Balance2 supplies every price: alternate, sub, main, list and sale
                            ' price 1. Value1 and Value2 supply the main and alternate/sub
                            ' quantities.
                            .AltPrice = RsBatch.Fields("Balance2").Value
                            .AltQty = RsBatch.Fields("Value2").Value

                            .SubPrice = RsBatch.Fields("Balance2").Value
                            .SubQty = RsBatch.Fields("Value2").Value

                            .AutoNumber = 0
                            .BatchNo = RsBatch.Fields("No").Value.ToString.Trim
                            .BinCode = udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).Bin

                            .Dated = RsBatch.Fields("date").Value
                            .Discount = 0
                            .DrugLic1 = ""
                            .DrugLic2 = ""

                            .ExpDated = RsBatch.Fields("Duedate").Value

                            .MainQty = RsBatch.Fields("Value1").Value
                            .MainPrice = RsBatch.Fields("Balance2").Value

                            .ListPrice = RsBatch.Fields("Balance2").Value
                            ' FormatNumber gives a three-decimal string in the current culture's
                            ' format, which is then stored in GrdAmount. A quantity of 3 at a
                            ' price of 12.5 gives 37.500.
                            .GrdAmount = FormatNumber(.MainQty * .MainPrice, 3)
                            .GrdPrice = .MainPrice

                            .ManufactureName = 0
                            .Markup = 0
                            .MasterCode2 = udtSaleVchHdr.GridInfo(iCnt1).ItemCode
                            .MasterCode1 = udtSaleVchHdr.GridInfo(iCnt1).udtVchItemMCBinRef(NewRow).MCCode
                            ' Status 1, 2 and 3 map to "New Batch", "Adj. Batch" and "Append
                            ' Batch". Any other status leaves Method at its default.
                            If RsBatch.Fields("Status").Value = 1 Then
                                .Method = "New Batch"
                            ElseIf RsBatch.Fields("Status").Value = 2 Then
                                .Method = "Adj. Batch"
                            ElseIf RsBatch.Fields("Status").Value = 3 Then
                                .Method = "Append Batch"

                            End If
                            .MfgDated = RsBatch.Fields("Mfgdate").Value
                            .MRP = RsBatch.Fields("Balance3").Value
                            .SalePrice1 = RsBatch.Fields("Balance2").Value

                            .Narration = RsBatch.Fields("Narration").Value
                            .Srno = RsBatch.Fields("SrNo").Value
                            .SupplierName = 0

                            ' Every V field except V2 repeats the formatted line amount. V2 holds
                            ' sale price 1.
                            .V1 = .GrdAmount
                            .V2 = .SalePrice1
                            .V3 = .GrdAmount
                            .V4 = .GrdAmount
                            .V5 = .GrdAmount

                            mBatchmSrno = mBatchmSrno + 1

                            RsBatch.MoveNext()
                        End With
                    End While
                End If

                ' Advancing the counter here also sets the next line's SrNo and the serial used by
                ' every per-line lookup.
                iCnt1 = iCnt1 + 1

                RsTran2.MoveNext()
            End While


            ' NoItems is set from the produced count only. The consumed pass below can clear it.
            NoItems = False
            If iCnt1 = 0 Then NoItems = True

            If RsTran2.State = ObjectStateEnum.adStateOpen Then RsTran2.Close()
            ' The same Recordset object is reopened for consumed lines. Type 8 takes rows with
            ' SrNo above 1000 and every other type takes rows above 9000.
            If VchType = 8 Then
                RsTran2.Open("Select * From Tran2  Where RecType In (2,7) and SrNo>1000 and VchCode=" & RS.Fields("VchCode").Value.ToString & " Order by Srno", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
            Else
                RsTran2.Open("Select * From Tran2  Where RecType In (2,7) and SrNo>9000 and VchCode=" & RS.Fields("VchCode").Value.ToString & " Order by Srno", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
            End If

            iCnt1 = 0
            While Not RsTran2.EOF
                ' Consumed lines are numbered from 1001: the first is 1001 and the second 1002.
                ' Their GST, description, parameter, serial and batch lookups all key on this
                ' number.
                udtSaleVchHdr.GridInfoConsumed(iCnt1).SrNo = iCnt1 + 1001

                udtSaleVchHdr.GridInfoConsumed(iCnt1).ItemCode = C_MS.MasterName2Code(Publicvariables.BusyMasterCode2Name(RsTran2.Fields("MasterCode1").Value.ToString), BusyMasterTypeEnum.Items)
                If udtSaleVchHdr.GridInfoConsumed(iCnt1).ItemCode = 0 Then
                    ErrorMsg = "Item Master Not Found At SrNo " & iCnt1 + 1001 & " (Name : " & Publicvariables.BusyMasterCode2Name(RsTran2.Fields("MasterCode1").Value.ToString) & ")"
                    GoTo FormatError
                End If

                udtSaleVchHdr.GridInfoConsumed(iCnt1).VchType = udtSaleVchHdr.VchType
                udtSaleVchHdr.GridInfoConsumed(iCnt1).VchDate = udtSaleVchHdr.VchDate
                udtSaleVchHdr.GridInfoConsumed(iCnt1).VchDualDate = udtSaleVchHdr.VchDate
                udtSaleVchHdr.GridInfoConsumed(iCnt1).Vchno = udtSaleVchHdr.Vchno
                ' Consumed lines swap the header sides: the material centre is the header Party
                ' and PartyCode is the header MatCent. With item-level centres on, the line's own
                ' MasterCode2 replaces the material centre.
                udtSaleVchHdr.GridInfoConsumed(iCnt1).MatCentCode = udtSaleVchHdr.Party
                If UdtInvConfig.udtInvMultiGodownDet.EnableItemLevelMC = True Then
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).MatCentCode = CreateMasterAuto(RsTran2.Fields("MasterCode2").Value.ToString, BusyMasterTypeEnum.CostCenters)

                End If

                udtSaleVchHdr.GridInfoConsumed(iCnt1).PartyCode = udtSaleVchHdr.MatCent

                Dim udtItem As DEN21.NewMasterService.udtMasterItem
                udtItem = C_NMS.LoadItemInfo_Vch(udtSaleVchHdr.GridInfoConsumed(iCnt1).ItemCode)

                udtSaleVchHdr.GridInfoConsumed(iCnt1).MainUnit = udtItem.MainUnit
                udtSaleVchHdr.GridInfoConsumed(iCnt1).AltUnit = udtItem.AltUnit
                udtSaleVchHdr.GridInfoConsumed(iCnt1).SubUnit = udtItem.SubUnit
                udtSaleVchHdr.GridInfoConsumed(iCnt1).ConFAU = udtItem.AltConFact

                udtSaleVchHdr.GridInfoConsumed(iCnt1).ItemName = udtItem.Name
                ' The display name stays the header material centre name, even though the code
                ' above is the Party.
                udtSaleVchHdr.GridInfoConsumed(iCnt1).MatCentName = udtSaleVchHdr.MatCentName
                udtSaleVchHdr.GridInfoConsumed(iCnt1).PerUnitSelectionName = udtItem.MainUnit
                udtSaleVchHdr.GridInfoConsumed(iCnt1).GrdTag_UnitName = CreateMasterAuto(RsTran2.Fields("CM3").Value.ToString, DEN21.enm_Masters.Unit)
                udtSaleVchHdr.GridInfoConsumed(iCnt1).PerUnitSelection = udtSaleVchHdr.GridInfoConsumed(iCnt1).GrdTag_UnitName
                udtSaleVchHdr.GridInfoConsumed(iCnt1).ConFTypeAU = udtItem.AltConType
                udtSaleVchHdr.GridInfoConsumed(iCnt1).ConFSU = udtItem.SubConFact
                udtSaleVchHdr.GridInfoConsumed(iCnt1).ConFTypeSU = udtItem.subConType

                ' Consumed lines flip signs for type 8 as well as 9, 10 and 11. A type 8 source
                ' Value1 of -3 gives MainQty 3.
                If VchType = 8 Or VchType = 9 Or VchType = 10 Or VchType = 11 Then
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).MainQty = RsTran2.Fields("Value1").Value.ToString * -1
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).AltQty = RsTran2.Fields("Value2").Value.ToString * -1
                Else
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).MainQty = RsTran2.Fields("Value1").Value.ToString
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).AltQty = RsTran2.Fields("Value2").Value.ToString
                End If


                udtSaleVchHdr.GridInfoConsumed(iCnt1).SubQty = udtSaleVchHdr.GridInfoConsumed(iCnt1).AltQty

                udtSaleVchHdr.GridInfoConsumed(iCnt1).MainQtyPlusFreeQty = udtSaleVchHdr.GridInfoConsumed(iCnt1).MainQty
                udtSaleVchHdr.GridInfoConsumed(iCnt1).AltQtyPlusFreeQty = udtSaleVchHdr.GridInfoConsumed(iCnt1).AltQty
                udtSaleVchHdr.GridInfoConsumed(iCnt1).SubQtyPlusFreeQty = udtSaleVchHdr.GridInfoConsumed(iCnt1).SubQty

                udtSaleVchHdr.GridInfoConsumed(iCnt1).BillMainQty = udtSaleVchHdr.GridInfoConsumed(iCnt1).MainQty
                udtSaleVchHdr.GridInfoConsumed(iCnt1).BillAltQty = udtSaleVchHdr.GridInfoConsumed(iCnt1).AltQty
                udtSaleVchHdr.GridInfoConsumed(iCnt1).BillSubQty = udtSaleVchHdr.GridInfoConsumed(iCnt1).SubQty


                ' Same column mapping as for produced lines: D4 to list price and rate, D3 to
                ' alternate and sub prices, D2 to net main price, and D5 to the amounts.
                udtSaleVchHdr.GridInfoConsumed(iCnt1).ListPrice = RsTran2.Fields("D4").Value.ToString

                udtSaleVchHdr.GridInfoConsumed(iCnt1).ListPriceMU = udtSaleVchHdr.GridInfoConsumed(iCnt1).ListPrice
                udtSaleVchHdr.GridInfoConsumed(iCnt1).ListPriceAU = RsTran2.Fields("D3").Value.ToString
                udtSaleVchHdr.GridInfoConsumed(iCnt1).ListPriceSU = RsTran2.Fields("D3").Value.ToString
                udtSaleVchHdr.GridInfoConsumed(iCnt1).RatePerUnit = RsTran2.Fields("D4").Value.ToString

                udtSaleVchHdr.GridInfoConsumed(iCnt1).ListPriceAllUnit = udtSaleVchHdr.GridInfoConsumed(iCnt1).RatePerUnit
                udtSaleVchHdr.GridInfoConsumed(iCnt1).Price = RsTran2.Fields("D2").Value.ToString
                udtSaleVchHdr.GridInfoConsumed(iCnt1).NetPriceMU = udtSaleVchHdr.GridInfoConsumed(iCnt1).Price
                udtSaleVchHdr.GridInfoConsumed(iCnt1).NetPriceAU = RsTran2.Fields("D3").Value.ToString
                udtSaleVchHdr.GridInfoConsumed(iCnt1).NetPriceSU = RsTran2.Fields("D3").Value.ToString

                udtSaleVchHdr.GridInfoConsumed(iCnt1).NetPriceAllUnit = udtSaleVchHdr.GridInfoConsumed(iCnt1).Price
                udtSaleVchHdr.GridInfoConsumed(iCnt1).Amount = RsTran2.Fields("D5").Value.ToString

                udtSaleVchHdr.GridInfoConsumed(iCnt1).AmtBeforeTax = RsTran2.Fields("D5").Value.ToString
                udtSaleVchHdr.GridInfoConsumed(iCnt1).ItemCostPriceBSundryAdjustment = udtSaleVchHdr.GridInfoConsumed(iCnt1).AmtBeforeTax
                udtSaleVchHdr.GridInfoConsumed(iCnt1).NetAmt = RsTran2.Fields("D5").Value.ToString

                udtSaleVchHdr.GridInfoConsumed(iCnt1).NetAmt_MultiCurr = udtSaleVchHdr.GridInfoConsumed(iCnt1).NetAmt

                Dim RsTaxSumm As New Recordset
                RsTaxSumm.CursorLocation = CursorLocationEnum.adUseClient

                If RsTaxSumm.State = ObjectStateEnum.adStateOpen Then RsTaxSumm.Close()

                ' GST rows are matched on the consumed line's SrNo from 1001 upward, not on the
                ' loop counter.
                RsTaxSumm.Open("Select   * From VchGStSumItemWise Where VchCode=" & RS.Fields("VchCode").Value.ToString & " and ItemSrNo=" & udtSaleVchHdr.GridInfoConsumed(iCnt1).SrNo, BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)

                ' Same GST rule as for produced lines: Value3 replaces the pre-tax amount, and
                ' LocType "1" chooses IGST over the CGST/SGST pair.
                If RsTaxSumm.RecordCount > 0 Then

                    udtSaleVchHdr.GridInfoConsumed(iCnt1).AmtBeforeTax = RsTran2.Fields("Value3").Value.ToString
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).AmtBeforTax_MultiCurr = udtSaleVchHdr.GridInfoConsumed(iCnt1).AmtBeforeTax

                    If RsTaxSumm.Fields("LocType").Value.ToString = "1" Then
                        udtSaleVchHdr.GridInfoConsumed(iCnt1).IGSTPer = RsTaxSumm.Fields("TaxRate").Value.ToString
                        udtSaleVchHdr.GridInfoConsumed(iCnt1).GSTIGST_AMT = RsTran2.Fields("D14").Value.ToString
                    Else
                        udtSaleVchHdr.GridInfoConsumed(iCnt1).CGSTPer = RsTaxSumm.Fields("TaxRate").Value.ToString
                        udtSaleVchHdr.GridInfoConsumed(iCnt1).SGSTPer = RsTaxSumm.Fields("TaxRate1").Value.ToString
                        udtSaleVchHdr.GridInfoConsumed(iCnt1).GSTCGST_AMT = RsTran2.Fields("D14").Value.ToString
                        udtSaleVchHdr.GridInfoConsumed(iCnt1).GSTSGST_AMT = RsTran2.Fields("D34").Value.ToString

                    End If
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).IGSTAmt_MultiCurr = udtSaleVchHdr.GridInfoConsumed(iCnt1).GSTIGST_AMT
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).CGSTAmt_MultiCurr = udtSaleVchHdr.GridInfoConsumed(iCnt1).GSTCGST_AMT
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).SGSTAmt_MultiCurr = udtSaleVchHdr.GridInfoConsumed(iCnt1).GSTSGST_AMT

                    udtSaleVchHdr.GridInfoConsumed(iCnt1).TaxAmt = 0
                End If


                ' Copied even without a GST row, so the rates and amounts then keep their default
                ' values.
                udtSaleVchHdr.GridInfoConsumed(iCnt1).GSTCGST = udtSaleVchHdr.GridInfoConsumed(iCnt1).CGSTPer
                udtSaleVchHdr.GridInfoConsumed(iCnt1).GSTSGST = udtSaleVchHdr.GridInfoConsumed(iCnt1).SGSTPer
                udtSaleVchHdr.GridInfoConsumed(iCnt1).GSTIGST = udtSaleVchHdr.GridInfoConsumed(iCnt1).IGSTPer

                udtSaleVchHdr.GridInfoConsumed(iCnt1).CGSTAmt = udtSaleVchHdr.GridInfoConsumed(iCnt1).GSTCGST_AMT
                udtSaleVchHdr.GridInfoConsumed(iCnt1).SGSTAmt = udtSaleVchHdr.GridInfoConsumed(iCnt1).GSTSGST_AMT
                udtSaleVchHdr.GridInfoConsumed(iCnt1).IGSTAmt = udtSaleVchHdr.GridInfoConsumed(iCnt1).GSTIGST_AMT

                udtSaleVchHdr.GridInfoConsumed(iCnt1).CurrencyCode = udtSaleVchHdr.CurrencyCode
                udtSaleVchHdr.GridInfoConsumed(iCnt1).CurrencyRate = udtSaleVchHdr.CurrencyRate


                Dim RsItmDesc As New Recordset
                RsItmDesc.CursorLocation = CursorLocationEnum.adUseClient
                If RsItmDesc.State = ObjectStateEnum.adStateOpen Then RsItmDesc.Close()
                ' Descriptions are matched on the 1001-based serial.
                RsItmDesc.Open("Select * From ItemDesc  Where VchCode=" & RS.Fields("VchCode").Value.ToString & " and SrNo=" & udtSaleVchHdr.GridInfoConsumed(iCnt1).SrNo, BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic, -1)
                If RsItmDesc.RecordCount > 0 Then
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).Desc1 = RsItmDesc.Fields("Desc1").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).Desc2 = RsItmDesc.Fields("Desc2").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).Desc3 = RsItmDesc.Fields("Desc3").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).Desc4 = RsItmDesc.Fields("Desc4").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).Desc5 = RsItmDesc.Fields("Desc5").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).Desc6 = RsItmDesc.Fields("Desc6").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).Desc7 = RsItmDesc.Fields("Desc7").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).Desc8 = RsItmDesc.Fields("Desc8").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).Desc9 = RsItmDesc.Fields("Desc9").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).Desc10 = RsItmDesc.Fields("Desc10").Value
                End If

                Dim NewRow As Integer = 0
                udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef = Nothing
                ReDim udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow)
                udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).SrNo = 1
                udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).GridSrNo = udtSaleVchHdr.GridInfoConsumed(iCnt1).SrNo
                ' The bin entry takes PartyCode, which holds the header MatCent, and its default
                ' bin, instead of the line's MatCentCode. The item-level override above does not
                ' reach the bin entry.
                udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).MCCode = udtSaleVchHdr.GridInfoConsumed(iCnt1).PartyCode
                udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).TargetBin = C_MS.MasterMC2BinDefCode(udtSaleVchHdr.GridInfoConsumed(iCnt1).PartyCode)
                udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).Bin = udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).TargetBin

                ' Type 8 is negated here too. A source -3 becomes a line MainQty of 3 and a
                ' bin-entry MainQty of -3.
                If VchType = 8 Or VchType = 9 Or VchType = 10 Or VchType = 11 Then
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).MainQty = udtSaleVchHdr.GridInfoConsumed(iCnt1).MainQtyPlusFreeQty * -1
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).AltQty = udtSaleVchHdr.GridInfoConsumed(iCnt1).AltQtyPlusFreeQty * -1
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).SubQty = udtSaleVchHdr.GridInfoConsumed(iCnt1).SubQtyPlusFreeQty * -1

                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).Amount = udtSaleVchHdr.GridInfoConsumed(iCnt1).Amount * -1
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).Discount = udtSaleVchHdr.GridInfoConsumed(iCnt1).TotalDiscount * -1
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).NetAmt = udtSaleVchHdr.GridInfoConsumed(iCnt1).NetAmt * -1
                Else

                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).MainQty = udtSaleVchHdr.GridInfoConsumed(iCnt1).MainQtyPlusFreeQty
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).AltQty = udtSaleVchHdr.GridInfoConsumed(iCnt1).AltQtyPlusFreeQty
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).SubQty = udtSaleVchHdr.GridInfoConsumed(iCnt1).SubQtyPlusFreeQty

                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).Amount = udtSaleVchHdr.GridInfoConsumed(iCnt1).Amount
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).Discount = udtSaleVchHdr.GridInfoConsumed(iCnt1).TotalDiscount
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).NetAmt = udtSaleVchHdr.GridInfoConsumed(iCnt1).NetAmt
                End If

                udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItmParameterRef = Nothing

                ReDim Preserve udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItmParameterRef(0)

                Dim RsItmParamDet As New Recordset
                RsItmParamDet.CursorLocation = CursorLocationEnum.adUseClient
                If RsItmParamDet.State = ObjectStateEnum.adStateOpen Then RsItmParamDet.Close()
                ' Parameter rows are matched on the 1001-based serial. The array sizing and config
                ' lookup follow the produced-line pattern.
                RsItmParamDet.Open("Select   * From  ItemParamDet Where VchCode=" & RS.Fields("VchCode").Value.ToString & " and VchItemSn=" & udtSaleVchHdr.GridInfoConsumed(iCnt1).SrNo & " Order By SrNo", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                If RsItmParamDet.RecordCount > 0 Then

                    ReDim Preserve udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItmParameterRef(RsItmParamDet.RecordCount)

                    Dim Srno As Integer = 0

                    Dim ParaGroupCode As Long = 0
                    Dim ConfigParam1 As Integer = 0
                    Dim ConfigParam2 As Integer = 0
                    Dim ConfigParam3 As Integer = 0

                    If RsItmParamDet.RecordCount > 0 Then
                        ObjMasterConfig.GetParamGrpConfig(udtSaleVchHdr.GridInfoConsumed(iCnt1).ItemCode, ConfigParam1, ConfigParam2, ConfigParam3, , , ParaGroupCode)
                    End If

                    While Not RsItmParamDet.EOF

                        With udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItmParameterRef(Srno)
                            .ItemSrno = udtSaleVchHdr.GridInfoConsumed(iCnt1).SrNo
                            .Srno = Srno + 1
                            .MainQty = RsItmParamDet.Fields("Value1").Value
                            .AltQty = RsItmParamDet.Fields("Value2").Value
                            ' Parameter quantities are made positive whatever the type.
                            If .MainQty < 0 Then .MainQty = .MainQty * -1
                            If .AltQty < 0 Then .AltQty = .AltQty * -1
                            .SubQty = .AltQty
                            .ItemCode = udtSaleVchHdr.GridInfoConsumed(iCnt1).ItemCode

                            ' For consumed lines both branches give the same result: the first
                            ' code is the header MatCent and the second is the Party, for every
                            ' voucher type.
                            If VchType = 8 Then
                                .MasterCode1 = udtSaleVchHdr.MatCent
                                .MasterCode2 = udtSaleVchHdr.Party
                            Else
                                .MasterCode1 = udtSaleVchHdr.MatCent
                                .MasterCode2 = udtSaleVchHdr.Party
                            End If


                            .SupplierName = udtSaleVchHdr.Party
                            ' Target centre and both bins are read from the line's bin entry
                            ' rather than looked up again, so they match the values written at the
                            ' bin entry above.
                            .TargetMcCode = udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).MCCode
                            .BinCode = udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).Bin
                            .TargetBinCode = udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).TargetBin

                            If ConfigParam1 = 0 Then .Para1 = RsItmParamDet.Fields("C1").Value Else .Para1 = ObjMasterConfig.MasterParameterName2Code(RsItmParamDet.Fields("C1").Value, 1, ParaGroupCode)
                            If ConfigParam2 = 0 Then .Para2 = RsItmParamDet.Fields("C2").Value Else .Para2 = ObjMasterConfig.MasterParameterName2Code(RsItmParamDet.Fields("C2").Value, 2, ParaGroupCode)
                            If ConfigParam3 = 0 Then .Para3 = RsItmParamDet.Fields("C3").Value Else .Para3 = ObjMasterConfig.MasterParameterName2Code(RsItmParamDet.Fields("C3").Value, 3, ParaGroupCode)

                            ' The lot number is the source voucher number, and BCN is used for
                            ' tracking, as on produced lines.
                            .BCN = RsItmParamDet.Fields("BCN").Value
                            .LotNo = RS.Fields("VchNo").Value.ToString.Trim

                            .TrackingID = .BCN
                            .TrackingNo = .BCN

                            .MainPrice = RsItmParamDet.Fields("D1").Value

                            .AltPrice = RsItmParamDet.Fields("D2").Value
                            .SubPrice = .AltPrice

                            .ListPrice = .MainPrice
                            ' Amount is quantity times price at first and is then replaced by D5.
                            ' The V fields keep the products, and the sale price falls back to MRP
                            ' when it is 0.
                            .Amount = .MainQty * .MainPrice

                            .V1 = .MainQty * .MainPrice
                            .V3 = .AltQty * .AltPrice
                            .V4 = .MainPrice
                            .V5 = .SubQty * .SubPrice

                            .MRP = RsItmParamDet.Fields("D3").Value

                            .SalePrice1 = RsItmParamDet.Fields("D4").Value
                            If .SalePrice1 = 0 Then .SalePrice1 = .MRP

                            .Amount = RsItmParamDet.Fields("D5").Value

                            Srno = Srno + 1
                            RsItmParamDet.MoveNext()
                        End With

                    End While
                End If


                udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef = Nothing

                Dim RsSerialNo As New Recordset
                RsSerialNo.CursorLocation = CursorLocationEnum.adUseClient
                If RsSerialNo.State = ObjectStateEnum.adStateOpen Then RsSerialNo.Close()
                ' Serial rows are matched on the 1001-based serial. The array is sized to
                ' RecordCount, which leaves one spare default slot.
                RsSerialNo.Open("Select   * From  ItemSerialNo Where VchCode=" & RS.Fields("VchCode").Value.ToString & " and VchItemSN=" & udtSaleVchHdr.GridInfoConsumed(iCnt1).SrNo & " Order By GridSN", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)

                ReDim udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(RsSerialNo.RecordCount)
                Dim mSerialCnt As Integer = 0
                While Not RsSerialNo.EOF

                    ' The field mapping is identical to the produced-line serial block. The
                    ' material centre and bin come from the consumed bin entry.
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).VchCode = 0
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).VchType = 0
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).VchNo = ""
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).Dated = RsSerialNo.Fields("date").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).ItemCode = udtSaleVchHdr.GridInfoConsumed(iCnt1).ItemCode
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).MCCode = udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).MCCode
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).BINCode = udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).Bin
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).VchItemSN = RsSerialNo.Fields("VchItemSN").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).GridSN = RsSerialNo.Fields("GridSN").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).MRP = RsSerialNo.Fields("D3").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).MainAfterDiscount = 0
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).MainAmount = RsSerialNo.Fields("D1").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).SerialNum = RsSerialNo.Fields("SerialNo").Value.ToString.Trim
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).MainUnit = RsSerialNo.Fields("Value1").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).AltUnit = RsSerialNo.Fields("Value2").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).SubUnit = RsSerialNo.Fields("Value2").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).MainPrice = RsSerialNo.Fields("D1").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).AltPrice = RsSerialNo.Fields("D2").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).SubPrice = RsSerialNo.Fields("D2").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).v1 = RsSerialNo.Fields("D1").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).v5 = RsSerialNo.Fields("D1").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).Desc1 = RsSerialNo.Fields("C1").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).Desc2 = RsSerialNo.Fields("C2").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).Desc3 = RsSerialNo.Fields("C3").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).Desc4 = RsSerialNo.Fields("C4").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).Desc5 = RsSerialNo.Fields("C5").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).Desc6 = RsSerialNo.Fields("C6").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).Desc7 = RsSerialNo.Fields("C7").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).Desc8 = RsSerialNo.Fields("C8").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).Desc9 = RsSerialNo.Fields("C9").Value
                    udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemSRNoRef(mSerialCnt).Desc10 = RsSerialNo.Fields("C10").Value

                    mSerialCnt = mSerialCnt + 1
                    RsSerialNo.MoveNext()
                End While


                udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemBatchRef = Nothing
                ReDim Preserve udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemBatchRef(0)

                Dim RsBatch As New Recordset
                RsBatch.CursorLocation = CursorLocationEnum.adUseClient
                If RsBatch.State = ObjectStateEnum.adStateOpen Then RsBatch.Close()
                ' Tran3 batch rows with RecType 2 are matched on the 1001-based serial. Sizing
                ' follows the produced-line batch pattern.
                RsBatch.Open("Select   * From  Tran3  Where RecType=2 and  VchCode=" & RS.Fields("VchCode").Value.ToString & " and ItemSrNo=" & udtSaleVchHdr.GridInfoConsumed(iCnt1).SrNo & " Order By SrNo", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                If RsBatch.RecordCount > 0 Then
                    ReDim Preserve udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemBatchRef(RsBatch.RecordCount)

                    Dim mBatchmSrno As Integer = 0
                    While Not RsBatch.EOF
                        With udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).udtItemBatchRef(mBatchmSrno)
                            ' ItemSrno is the consumed SrNo. The counter-based Srno is replaced by
                            ' the source SrNo below.
                            .ItemSrno = udtSaleVchHdr.GridInfoConsumed(iCnt1).SrNo
                            .Srno = mBatchmSrno + 1
                            .Vchtype = VchType
                            .VchNo = udtSaleVchHdr.Vchno

                            .AltPrice = RsBatch.Fields("Balance2").Value
                            .AltQty = RsBatch.Fields("Value2").Value

                            .SubPrice = RsBatch.Fields("Balance2").Value
                            .SubQty = RsBatch.Fields("Value2").Value

                            .AutoNumber = 0
                            .BatchNo = RsBatch.Fields("No").Value.ToString.Trim


                            .BinCode = udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).Bin
                            .Dated = RsBatch.Fields("date").Value
                            .Discount = 0
                            .DrugLic1 = ""
                            .DrugLic2 = ""

                            .ExpDated = RsBatch.Fields("Duedate").Value

                            .MainQty = RsBatch.Fields("Value1").Value
                            .MainPrice = RsBatch.Fields("Balance2").Value

                            .ListPrice = RsBatch.Fields("Balance2").Value
                            ' The amount is formatted to three decimals as for produced batches.
                            ' V1, V3, V4 and V5 repeat it and V2 carries the sale price.
                            .GrdAmount = FormatNumber(.MainQty * .MainPrice, 3)
                            .GrdPrice = .MainPrice

                            .ManufactureName = 0
                            .Markup = 0
                            .MasterCode2 = udtSaleVchHdr.GridInfoConsumed(iCnt1).ItemCode
                            .MasterCode1 = udtSaleVchHdr.GridInfoConsumed(iCnt1).udtVchItemMCBinRef(NewRow).MCCode
                            ' Status 1, 2 and 3 map to batch methods. Other values leave Method
                            ' unset.
                            If RsBatch.Fields("Status").Value = 1 Then
                                .Method = "New Batch"
                            ElseIf RsBatch.Fields("Status").Value = 2 Then
                                .Method = "Adj. Batch"
                            ElseIf RsBatch.Fields("Status").Value = 3 Then
                                .Method = "Append Batch"


                            End If
                            .MfgDated = RsBatch.Fields("Mfgdate").Value
                            .MRP = RsBatch.Fields("Balance3").Value
                            .SalePrice1 = RsBatch.Fields("Balance2").Value

                            .Narration = RsBatch.Fields("Narration").Value
                            .Srno = RsBatch.Fields("SrNo").Value
                            .SupplierName = 0

                            .V1 = .GrdAmount
                            .V2 = .SalePrice1
                            .V3 = .GrdAmount
                            .V4 = .GrdAmount
                            .V5 = .GrdAmount

                            mBatchmSrno = mBatchmSrno + 1

                            RsBatch.MoveNext()
                        End With
                    End While
                End If

                ' The counter drives both the array slot and the 1001-based SrNo of the next
                ' consumed line.
                iCnt1 = iCnt1 + 1

                RsTran2.MoveNext()
            End While

            ' Consumed lines alone are enough to clear NoItems. It stays True only when both item
            ' passes found nothing.
            If iCnt1 > 0 Then NoItems = False

            If RsTran2.State = ObjectStateEnum.adStateOpen Then RsTran2.Close()
            ' Tran2 rows with RecType 3 become bill sundries, renumbered 1, 2, 3… in SrNo order.
            RsTran2.Open("Select * From Tran2  Where RecType In (3) and VchCode=" & RS.Fields("VchCode").Value.ToString & " Order by Srno", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
            iCnt1 = 0
            While Not RsTran2.EOF
                udtSaleVchHdr.GridBSInfo(iCnt1).SrNo = iCnt1 + 1
                udtSaleVchHdr.GridBSInfo(iCnt1).BSundryName = Publicvariables.BusyMasterCode2Name(RsTran2.Fields("MasterCode1").Value.ToString)
                ' Resolved as a BillSundry master. 0 means not found and is checked once the
                ' amount fields are filled.
                udtSaleVchHdr.GridBSInfo(iCnt1).BSCode = C_MS.MasterName2Code(udtSaleVchHdr.GridBSInfo(iCnt1).BSundryName, BusyMasterTypeEnum.BillSundry)

                ' The sundry amount comes from Value3. V1 and the multi-currency amount repeat it,
                ' V2 is 0, and the currency follows the header.
                udtSaleVchHdr.GridBSInfo(iCnt1).Amount = RsTran2.Fields("Value3").Value.ToString

                udtSaleVchHdr.GridBSInfo(iCnt1).V1 = udtSaleVchHdr.GridBSInfo(iCnt1).Amount
                udtSaleVchHdr.GridBSInfo(iCnt1).V2 = 0

                udtSaleVchHdr.GridBSInfo(iCnt1).BS_MultiCurrency = udtSaleVchHdr.GridBSInfo(iCnt1).Amount
                udtSaleVchHdr.GridBSInfo(iCnt1).BS_CurrCode = udtSaleVchHdr.CurrencyCode
                udtSaleVchHdr.GridBSInfo(iCnt1).BS_CurrRate = udtSaleVchHdr.CurrencyRate

                ' An unknown bill sundry aborts the voucher through FormatError, so nothing
                ' already built is saved.
                If udtSaleVchHdr.GridBSInfo(iCnt1).BSCode = 0 Then
                    ErrorMsg = "Bill Sundry Master Not Found At SrNo " & iCnt1 + 1 & " (Name : " & Publicvariables.BusyMasterCode2Name(RsTran2.Fields("MasterCode1").Value.ToString) & ")"
                    GoTo FormatError
                End If

                Dim udtBSM As DEN21.ExternalVoucherUDT.udtMasterBillSundry
                ' The master's flags decide which account heads the sundry posts to below.
                udtBSM = C_Addon.LoadBSundryMaster(udtSaleVchHdr.GridBSInfo(iCnt1).BSCode)

                ' Both posting accounts default to 0, meaning no separate account. They stay 0 for
                ' voucher types outside the branches below.
                Dim BSStockAccPost As Long = 0
                Dim BSPartyAccPost As Long = 0

                ' Types 9, 11, 12 and 3 use the sale-side flags: a separate stock head is used
                ' only when the sundry is not adjusted in the amount and a special account is set.
                ' Types 2, 8 and 6 use the purchase flags. For example, type 8 with PurSpcAccHere
                ' True and PurAdjustInAmt False posts to PurAccHeadPost.
                If VchType = 9 Or VchType = 11 Or VchType = 12 Or VchType = 3 Then

                    If udtBSM.SaleAdjustInAmt = False And udtBSM.SaleSpcAccHere = True Then
                        BSStockAccPost = udtBSM.SaleAccHeadPost
                    ElseIf udtBSM.SaleAdjustInAmt = True Then
                        BSStockAccPost = 0
                    End If
                ElseIf VchType = 2 Or VchType = 8 Or VchType = 6 Then
                    If udtBSM.PurSpcAccHere = True Then
                        If udtBSM.PurAdjustInAmt = False Then
                            BSStockAccPost = udtBSM.PurAccHeadPost
                        ElseIf udtBSM.PurAdjustInAmt = True Then
                            BSStockAccPost = 0
                        End If
                    End If
                End If

                ' Party posting uses its own type sets. The sale side is again 9, 11, 12 and 3,
                ' but the purchase side is 2, 27, 8 and 10. A type 6 voucher can therefore get a
                ' stock head but never a party head here.
                If VchType = 9 Or VchType = 11 Or VchType = 12 Or VchType = 3 Then
                    If udtBSM.SaleAdjustPartyAmt = False And udtBSM.SaleSpcPartyHere = True Then
                        BSPartyAccPost = udtBSM.SalePartyHeadPost
                    ElseIf udtBSM.SaleAdjustPartyAmt = True Then
                        BSPartyAccPost = 0
                    End If
                ElseIf VchType = 2 Or VchType = 27 Or VchType = 8 Or VchType = 10 Then
                    If udtBSM.PurAdjustPartyAmt = False And udtBSM.PurSpcPartyHere = True Then
                        BSPartyAccPost = udtBSM.PurPartyHeadPost
                    ElseIf udtBSM.PurAdjustPartyAmt = True Then
                        BSPartyAccPost = 0
                    End If
                End If

                ' Calculate comes from Value2 and Percentage from Value1. Type and fed-as mode
                ' come from the master rather than the source.
                udtSaleVchHdr.GridBSInfo(iCnt1).Calculate = RsTran2.Fields("Value2").Value.ToString
                udtSaleVchHdr.GridBSInfo(iCnt1).Percentage = RsTran2.Fields("Value1").Value.ToString
                udtSaleVchHdr.GridBSInfo(iCnt1).BSType = udtBSM.Type
                udtSaleVchHdr.GridBSInfo(iCnt1).BSPerRs = udtBSM.BSFedAs


                udtSaleVchHdr.GridBSInfo(iCnt1).AccountPost = BSStockAccPost
                udtSaleVchHdr.GridBSInfo(iCnt1).AccountPartyPost = BSPartyAccPost
                udtSaleVchHdr.GridBSInfo(iCnt1).BS_NonAffectiveNature = TranModule.EnumBSNonAffectiveNature.Normal

                iCnt1 = iCnt1 + 1
                RsTran2.MoveNext()
            End While


            ' Progress(Of Integer) captures the current synchronization context when it is
            ' created, so reports raised during the save run ReportProgress on the creating
            ' thread, here the form's UI thread.
            Dim ProgressHandler As New Progress(Of Integer)(AddressOf ReportProgress)

            ' The header's VchCode is 0 for a new voucher or the code found by the ExternalVchId
            ' lookup. The returned code is the one used for regeneration below.
            NewVchCode = objIVouchers.SaveInvVoucher(udtSaleVchHdr, VchType, ProgressHandler, udtSaleVchHdr.VchCode, "", (CompInfo.BooksFrom), False, False, CompInfo.BooksFrom, True)

            ' Regeneration runs only when the voucher has at least one item line and CheckReGen is
            ' unchecked.
            If NoItems = False Then
                If CheckReGen.Checked = False Then
                    C_Addon.AfterSaveRegenerate(NewVchCode, VchType, udtSaleVchHdr)
                End If
            End If

            ' Sets D1 on the source Tran1 row to its Stamp value. This runs only after a save that
            ' did not throw, so failed or skipped vouchers keep their old D1.
            BusyConn.Execute("Update Tran1  Set D1=Stamp Where VchCode=" & RS.Fields("VchCode").Value.ToString)
            ' Success is written to both the import log and the error-log file, using the same
            ' message text.
            SaveLog(P_VchName, udtSaleVchHdr.VchDate, udtSaleVchHdr.Vchno, "Voucher Save Successfully !")

            Publicvariables.SaveErrorToErrorLogFile(CurrentRunningPosition, Trim(RS.Fields("VchNo").Value), Trim(RS.Fields("Date").Value), "Voucher Save Successfully !", "")

        Catch ex As Exception

            ' The Catch block reads RS again, so the source row must still be current here. A
            ' failure in these reads would leave the method unhandled.
            Publicvariables.SaveErrorToErrorLogFile(CurrentRunningPosition, Trim(RS.Fields("VchNo").Value), Trim(RS.Fields("Date").Value), GetErrorDetails(ex), "")
            SaveLog(P_VchName, udtSaleVchHdr.VchDate, udtSaleVchHdr.Vchno, ex.ToString)
        End Try

        ' Stops the success and Catch paths from falling into the FormatError block below.
        Exit Sub
' Reached only through GoTo from inside the Try block, with ErrorMsg already set. SaveInvVoucher
' has not run on this path, so nothing is saved.
FormatError:

        ' Validation failures go to the same two logs as exceptions, but with the readable
        ' ErrorMsg instead of exception details.
        Publicvariables.SaveErrorToErrorLogFile(CurrentRunningPosition, Trim(RS.Fields("VchNo").Value), Trim(RS.Fields("Date").Value), ErrorMsg, "")
        SaveLog(P_VchName, udtSaleVchHdr.VchDate, udtSaleVchHdr.Vchno, ErrorMsg)
    End Sub

    ''' <summary>Shows the save's progress, in percent, in ProgressBar2.</summary>
    Private Sub ReportProgress(ByVal P_Percent As Integer)
        ' Runs once for each progress report raised during SaveInvVoucher, through the Progress(Of
        ' Integer) created before the save.
        DisplayProgress(P_Percent)
    End Sub

End Class
