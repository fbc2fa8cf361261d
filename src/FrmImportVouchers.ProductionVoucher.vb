' Copies one source voucher, the current row of RS read over BusyConn, into the target books as an
' inventory voucher saved through DEN21.InventryVoucherUDT.SaveInvVoucher. SaveProductionVoucher
' builds the header from that row and resolves each master by name, auto-creating material
' centres, units and, when P_ImportType is 3, bills of material. It checks Tran1 for the same
' external ID and then either skips that voucher or overwrites it. It fills three grids in order:
' Tran2 item rows with SrNo below 1000 go into GridInfo, rows above 1000 into GridInfoConsumed,
' and RecType 3 rows into GridBSInfo as bill sundries; each item line gets one bin entry carrying
' its parameter, serial and batch rows. A missing master jumps to ExitLine and an exception lands
' in the Catch, and both only write logs; a completed save is followed by regeneration, a stamp on
' the source Tran1 row and a success log, while DisplayProgress shows the save's progress reports.
Imports ADODB
Imports DEN21
Partial Public Class FrmImportVouchers
    Inherits System.Windows.Forms.Form

#Region "Save Production Voucher"

    ''' <summary>
    ''' Reads everything for the voucher whose VchCode is in RS: Tran1, Tran2, Tran3, VchOtherInfo,
    ''' VchGStSumItemWise, ItemDesc, ItemParamDet and ItemSerialNo on BusyConn, plus one Master1
    ''' lookup on DollarConn. P_VchName only labels the SaveLog entries. RS must stay on a valid row
    ''' for the whole call, because both the Catch and ExitLine read its VchNo and Date fields again
    ''' to write their log lines.
    ''' </summary>
    Private Sub SaveProductionVoucher(ByVal RS As ADODB.Recordset, ByVal P_VchName As String)
        ' Holds the message for a master that cannot be resolved; it is set just before every GoTo
        ' ExitLine and written to both logs there.
        Dim ErrStr As String = ""
        Dim VchType As Integer
        Dim MasterName As String
        ' Used only for item parameter groups, through GetParamGrpConfig and
        ' MasterParameterName2Code inside the two item loops.
        Dim ObjMasterConfig As New DEN21.MasterConfig
        Dim udtSource As New DEN21.InventryVoucherUDT.TranSaleVchHeaderDetails
        ' SaveInvVoucher on this object turns the finished udtSource into a stored voucher at the
        ' end; its return value goes into NewVchCode and is passed on to AfterSaveRegenerate.
        Dim newInvVchr As DEN21.InventryVoucherUDT

        Dim NewVchCode As Long
        udtSource = Nothing
        newInvVchr = New DEN21.InventryVoucherUDT
        Try
            Dim ExternalVoucherID As String = ""
            ' The key joins the ExternalVchId prefix with the trimmed source type, number and
            ' code, separated by slashes. With prefix P, type 8, number 12 and code 345, the key
            ' is "P/8/12/345". The same key is written into the header and searched for in Tran1
            ' below, so changing its format makes vouchers imported earlier look new.
            ExternalVoucherID = ExternalVchId & "/" & RS.Fields("VchType").Value.ToString.Trim & "/" & RS.Fields("VchNo").Value.ToString.Trim & "/" & RS.Fields("VchCode").Value.ToString.Trim

            udtSource.ExternalVchId = ExternalVoucherID

            ' VchType is an Integer, so the trimmed text is converted implicitly; text that is not
            ' numeric raises here, and the Catch logs the voucher without saving it.
            VchType = RS.Fields("VchType").Value.ToString.Trim
            ' PadLeft(20) right-aligns the number in a 20-character field, so "12" becomes 18
            ' spaces followed by 12. A number longer than 20 characters is kept whole here,
            ' because PadLeft never shortens text.
            udtSource.Vchno = RS.Fields("VchNo").Value.ToString.Trim.PadLeft(20)
            ' AutoVchNo and VchCode start at 0 for a new voucher. When an earlier import is
            ' overwritten, the duplicate check below replaces both with the stored voucher's
            ' values.
            udtSource.AutoVchNo = 0
            udtSource.VchType = RS.Fields("VchType").Value.ToString.Trim
            udtSource.VchDate = RS.Fields("Date").Value.ToString
            ' Each grid row later copies VchDate into both its own VchDate and VchDualDate, so the
            ' header's two dates stay equal all the way through.
            udtSource.VchDualDate = udtSource.VchDate
            udtSource.VchCode = 0

            MasterName = BusyMasterCode2Name(RS.Fields("VchSeriesCode").Value.ToString)
            ' The two leading characters of the name returned by BusyMasterCode2Name are dropped
            ' before the series lookup, so "ABMain" becomes "Main". A name shorter than two
            ' characters gives Right a negative length, which raises an ArgumentException, and the
            ' Catch logs it.
            MasterName = Microsoft.VisualBasic.Right(MasterName, MasterName.Length - 2)
            udtSource.VchNetAmt = RS.Fields("VchAmtBaseCur").Value.ToString
            ' The series is matched by name within this voucher type. A result of 0 means no
            ' match, but it is reported only after the duplicate check, so a voucher skipped as
            ' already present is never tested for its series.
            udtSource.SeriesCode = C_MS.MasterSeriesName2Code(MasterName, VchType)
            udtSource.VchType = RS.Fields("VchType").Value.ToString.Trim


            ' Type 8 reads its material centre from CM1 and its bill-of-material name from
            ' MasterCode1. Every other type takes the material centre from MasterCode1 and the
            ' bill of material from MasterCode2. The same column choice is repeated in the two
            ' auto-create blocks below.
            If VchType = 8 Then
                udtSource.MatCentName = BusyMasterCode2Name(RS.Fields("CM1").Value.ToString)
                udtSource.PartyName = BusyMasterCode2Name(RS.Fields("MasterCode1").Value.ToString)
            Else
                udtSource.PartyName = BusyMasterCode2Name(RS.Fields("MasterCode2").Value.ToString)
                udtSource.MatCentName = BusyMasterCode2Name(RS.Fields("MasterCode1").Value.ToString)
            End If
            ' The bill of material is found under PartyName, because that field holds the name
            ' read from the bill-of-material column chosen above. A result of 0 means no match.
            udtSource.BOMCode = C_MS.MasterName2Code(udtSource.PartyName, BusyMasterTypeEnum.BillOfMaterial, 0)
            udtSource.MatCent = C_MS.MasterName2Code(udtSource.MatCentName, BusyMasterTypeEnum.CostCenters, 0)

            ' Party is copied from MatCent here and again after the auto-create below. The second
            ' copy is what makes Party pick up a newly created material-centre code.
            udtSource.Party = udtSource.MatCent
            udtSource.SalePurType = 0

            ' A material centre missing in the target is created from the source code, whatever
            ' P_ImportType holds. The new code then replaces the 0.
            If udtSource.MatCent = 0 Then
                If VchType = 8 Then
                    udtSource.MatCent = CreateMasterAuto(RS.Fields("CM1").Value.ToString, BusyMasterTypeEnum.CostCenters)
                Else
                    udtSource.MatCent = CreateMasterAuto(RS.Fields("MasterCode1").Value.ToString, BusyMasterTypeEnum.CostCenters)
                End If
            End If
            udtSource.Party = udtSource.MatCent


            ' A bill of material is created only while P_ImportType is 3. With any other value a
            ' missing one stays 0 and is caught by the BOM check further down, unless item-level
            ' material centres are enabled.
            If udtSource.BOMCode = 0 And P_ImportType = 3 Then
                If VchType = 8 Then
                    udtSource.BOMCode = CreateMasterAuto(RS.Fields("MasterCode1").Value.ToString, BusyMasterTypeEnum.BillOfMaterial)
                Else
                    udtSource.BOMCode = CreateMasterAuto(RS.Fields("MasterCode2").Value.ToString, BusyMasterTypeEnum.BillOfMaterial)
                End If
            End If


            Dim RS_Check As New Recordset

            Dim ChkCode As Long = 0
            RS_Check = New ADODB.Recordset
            ChkCode = 0
            RS_Check.CursorLocation = CursorLocationEnum.adUseClient
            ' Apostrophes in the key are doubled so the key can sit inside a SQL string literal.
            ' Rows with an empty ExternalVchId are excluded, so vouchers entered by hand never
            ' match.
            RS_Check = C_EQ.RunSqlQueryReturn("Select VchCode,VchNo,AutoVchNo From Tran1 " & _
                                              " Where  Len(ExternalVchId)>0 and " & _
                                              " ExternalVchId ='" & ExternalVoucherID.Replace("'", "''") & "' " & _
                                              " ", 1)
            ' Only the first matching Tran1 row is used, even if more than one row shares the key.
            If RS_Check.RecordCount > 0 Then
                ChkCode = RS_Check.Fields("VchCode").Value

                ' With RadioButton2 checked, an existing voucher is skipped. The progress file
                ' gets a line, and Exit Sub returns before any master check, SaveLog or error-log
                ' entry runs.
                If RadioButton2.Checked = True Then
                    SaveTextFile("Progress", vbNewLine & Now() & vbTab & "Voucher Already Exist " & vbTab & "VchNo " & udtSource.Vchno _
                             & vbTab & "Date " & udtSource.VchDate)

                    Exit Sub
                Else
                    ' In the other mode the stored VchCode, VchNo and AutoVchNo are reused, and
                    ' that VchCode is later passed to SaveInvVoucher in place of 0.
                    udtSource.VchCode = ChkCode
                    ' The stored number is trimmed, padded to 20 and cut to its first 20
                    ' characters, so a 25-character number keeps only its first 20.
                    udtSource.Vchno = Microsoft.VisualBasic.Left(RS_Check.Fields("VchNo").Value.ToString.Trim.PadLeft(20), 20)
                    udtSource.AutoVchNo = RS_Check.Fields("AutoVchNo").Value.ToString
                End If

            End If

            Dim BinEntry As Boolean = False
            If (VchType = 11 Or VchType = 4) And udtSource.SalePurType = 0 Then
                BinEntry = True
            End If

            ' This check follows the duplicate check, so the series is tested only for vouchers
            ' that will actually be saved.
            If udtSource.SeriesCode = 0 Then
                ErrStr = "Voucher Series Not Found  (Name : " & MasterName & ")"
                GoTo ExitLine
            End If


            ' With item-level material centres enabled, a 0 BOM code is let through, and the
            ' Master1 query below then finds no row and leaves the BOM unit code at 0.
            If udtSource.BOMCode = 0 And UdtInvConfig.udtInvMultiGodownDet.EnableItemLevelMC = False Then
                ErrStr = "BOM Not Found  (Name : " & udtSource.PartyName & ")"
                GoTo ExitLine
            End If

            Dim RSLI As New Recordset
            RSLI = New ADODB.Recordset
            ' BOMQty comes from Value1 of the first source item row (SrNo 1). If that row does not
            ' exist, reading the field at EOF raises, and the Catch logs the voucher.
            RSLI.Open("Select Value1 From Tran2 " & _
            " Where SrNo=1 and   VchCode=" & RS.Fields("VchCode").Value.ToString, BusyConn, _
                      CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
            udtSource.BOMQty = RSLI.Fields("Value1").Value
            If RSLI.State = ObjectStateEnum.adStateOpen Then RSLI.Close()
            ' The same recordset object is reopened, this time on DollarConn, to read the bill of
            ' material's unit from V2 in the target's Master1. If no row matches, for example when
            ' BOMCode is 0, BomUnitCode keeps whatever it already held.
            RSLI.Open("Select V2 From Master1 " & _
            " Where  Code=" & udtSource.BOMCode, DollarConn, _
                      CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
            If Not RSLI.EOF Then udtSource.BomUnitCode = RSLI.Fields("V2").Value
            udtSource.Currency = 0
            ' Creation, printing and preparation stamps all take the time of the import, not the
            ' source voucher's times. Each Now() is a separate call, so these values can differ
            ' slightly.
            udtSource.CreationTime = Now()
            udtSource.CreationDate = Now()


            ' The target user is recorded as creator, approver and auditor alike.
            udtSource.UserName = DollarUserName

            udtSource.PrintingTime = Now()
            udtSource.PrintingDate = Now()
            udtSource.ApprovedBy = DollarUserName
            udtSource.AuditBy = DollarUserName

            udtSource.CurrencyFact = 0
            udtSource.CurrencySymbol = 1
            udtSource.VchWiseMC = True

            udtSource.JobCardProcess = 1443
            udtSource.PreparationDate = Now()
            udtSource.PreparationTime = Now()
            ' The Nepali date is derived from the source Date field, not from the VchDate string
            ' stored above.
            udtSource.NepaliDate = SetRomanDate_2_NepaliDate(RS.Fields("Date").Value)
            ' Because + binds tighter than &, the year is incremented before it is joined. For
            ' FYBegin in year N, the text is N, a dash, then N+1.
            udtSource.NepaliFY = Year(CompInfo.FYBegin) & "-" & Year(CompInfo.FYBegin) + 1
            Dim MOrderType As String = ""
            Dim MProcessMode As String = ""

            ' Types 4 and 11 get the NRGP order type and every other type gets Fixed Mode. Process
            ' mode is Direct in all three branches, so only the order type varies. These two
            ' strings are the inputs GetVchRectypeID uses to choose the record-type pair.
            If VchType = 4 Then
                MOrderType = "NRGP - Non Returnable Goods"
                MProcessMode = "Direct"
            ElseIf VchType = 11 Then
                MOrderType = "NRGP - Non Returnable Goods"
                MProcessMode = "Direct"
            Else
                MOrderType = "Fixed Mode"
                MProcessMode = "Direct"
            End If

            Dim TMp As New TranModule.udtRectypeID
            ' Both IDs come from this one call: newRectypeID becomes the header's Rectype and
            ' AdjRectypeID becomes RectypeAdjustID.
            TMp = GetVchRectypeID(VchType, MOrderType, MProcessMode)


            udtSource.Rectype = TMp.newRectypeID
            udtSource.RectypeAdjustID = TMp.AdjRectypeID
            ' MatIssRecType is set to None only for Fixed Mode. For types 4 and 11 it keeps its
            ' default value.
            If MOrderType = "Fixed Mode" Then
                udtSource.MatIssRecType = TranModule.EnumVchMatIssueRecType.None
            End If

            ' These are the defaults used when the source row has no currency. They are replaced
            ' only when CM5 holds a positive code.
            udtSource.CurrencyCode = 1391
            udtSource.CurrencyRate = 1


            ' Val returns 0 for empty or non-numeric text, so such a CM5 keeps the defaults. The
            ' conversion rate is read from CurConRate only in this branch.
            If Val(RS.Fields("CM5").Value.ToString) > 0 Then
                udtSource.CurrencyCode = C_MS.MasterName2Code(BusyMasterCode2Name(RS.Fields("CM5").Value.ToString), enm_Masters.Currency, 0)
                udtSource.CurrencyRate = RS.Fields("CurConRate").Value.ToString
                ' The rate has already been copied when the missing currency is detected, but the
                ' voucher is not saved because ExitLine only logs.
                If udtSource.CurrencyCode = 0 Then
                    ErrStr = "Currency Master Not Found  (Name : " & BusyMasterCode2Name(RS.Fields("CM5").Value.ToString) & ")"
                    GoTo ExitLine
                End If

            End If

            ' The array has 21 slots (0 to 20). Only slots 0 to 19 are filled below, so slot 20
            ' stays Nothing in OFld.
            Dim [OF](20) As String

            Dim IC As Integer

            [OF] = New String(20) {}
            udtSource.GridAccInfo = Nothing
            udtSource.GridInfoConsumed = Nothing
            ' ReDim Preserve on an array set to Nothing simply allocates it, here with 1000 slots
            ' (0 to 999). Any grid with more source rows than that raises IndexOutOfRange, and the
            ' Catch logs the voucher.
            ReDim Preserve udtSource.GridInfoConsumed(999)

            udtSource.GridInfo = Nothing
            ReDim Preserve udtSource.GridInfo(999)
            udtSource.GridBSInfo = Nothing
            ReDim Preserve udtSource.GridBSInfo(999)


            udtSource.GridInfoWorkOrder = Nothing
            ReDim Preserve udtSource.GridInfoWorkOrder(999)
            udtSource.GridBSInfo = Nothing
            ReDim Preserve udtSource.GridBSInfo(999)

            Dim RSOF As New Recordset
            RSOF = New ADODB.Recordset
            IC = 0
            RSOF.CursorLocation = CursorLocationEnum.adUseClient
            ' A client-side cursor is set before Open so that RecordCount is a real count; the If
            ' below relies on that.
            RSOF.Open("Select * From VchOtherInfo " & _
                              " Where VchCode=" & RS.Fields("VchCode").Value.ToString, BusyConn, _
                              CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
            If RSOF.RecordCount > 0 Then
                For IC = 0 To 19
                    ' The + runs before the &, so IC 0 reads column OF1 and IC 19 reads OF20. A
                    ' Null in one of these columns is assigned as it stands.
                    [OF](IC) = RSOF.Fields("OF" & IC + 1).Value
                Next
                udtSource.OFld = [OF]

                ' Transport details are enabled only when a VchOtherInfo row exists. Otherwise the
                ' transport, OFld and narrations keep their defaults.
                udtSource.udtTranport.EnableTransport = True


                udtSource.udtTranport.TransportName = RSOF.Fields("Transport").Value.ToString
                udtSource.udtTranport.Vechile = RSOF.Fields("VehicleNo").Value.ToString
                udtSource.udtTranport.GrNo = RSOF.Fields("GrNO").Value.ToString
                udtSource.udtTranport.PinNo = RSOF.Fields("PinCode").Value.ToString
                udtSource.udtTranport.EWayBillDate = RSOF.Fields("EWayBillDate").Value.ToString

                ' Each narration is cut to its first 80 characters; shorter text is kept whole.
                udtSource.Narr1 = Microsoft.VisualBasic.Left(RSOF.Fields("Narration1").Value.ToString, 80)
                udtSource.Narr2 = Microsoft.VisualBasic.Left(RSOF.Fields("Narration2").Value.ToString, 80)

                ' The transport name is passed as the raw field value, and this runs after the
                ' transport fields have already been copied as text.
                CreateMasterGeneralAuto(RSOF.Fields("Transport").Value, 70)
            End If

            Dim RSTran2 As New Recordset
            RSTran2 = New ADODB.Recordset
            ' This query reads produced item lines: RecType 2 or 7 with SrNo below 1000, in SrNo
            ' order. Consumed lines are read later with SrNo above 1000, so a row with SrNo
            ' exactly 1000 is never imported.
            RSTran2.Open("Select * From Tran2 " & _
                              " Where RecType In (2,7) and SrNo<1000 and VchCode=" & RS.Fields("VchCode").Value.ToString & " Order by Srno", BusyConn, _
                              CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
            Dim Icount As Integer
            Icount = 0
            ' Icount is the 0-based slot. The grid SrNo is renumbered as Icount + 1 rather than
            ' copied from the source, and the GST, ItemDesc, parameter, serial and batch lookups
            ' are keyed on that number. Those child rows therefore line up with their item only
            ' when the source lines are numbered 1, 2, 3 without gaps.
            Do While Not RSTran2.EOF

                udtSource.GridInfo(Icount).SrNo = Icount + 1
                ' The item is matched by the name of its source master. A 0 stops the import of
                ' the whole voucher at this line, and earlier lines are not saved.
                udtSource.GridInfo(Icount).ItemCode = C_MS.MasterName2Code(BusyMasterCode2Name(RSTran2.Fields("MasterCode1").Value.ToString), BusyMasterTypeEnum.Items, 0)

                If udtSource.GridInfo(Icount).ItemCode = 0 Then
                    ErrStr = "Item Master Not Found At SrNo " & Icount + 1 & " (Name : " & BusyMasterCode2Name(RSTran2.Fields("MasterCode1").Value.ToString) & ")"
                    GoTo ExitLine
                End If
                udtSource.GridInfo(Icount).VchType = udtSource.VchType
                udtSource.GridInfo(Icount).VchDate = udtSource.VchDate
                udtSource.GridInfo(Icount).VchDualDate = udtSource.VchDate
                udtSource.GridInfo(Icount).Vchno = udtSource.Vchno
                ' Each line starts with the header's material centre. With item-level material
                ' centres enabled, the line's own MasterCode2 centre, created if missing, replaces
                ' it.
                udtSource.GridInfo(Icount).MatCentCode = udtSource.MatCent
                If UdtInvConfig.udtInvMultiGodownDet.EnableItemLevelMC = True Then
                    udtSource.GridInfo(Icount).MatCentCode = CreateMasterAuto(RSTran2.Fields("MasterCode2").Value.ToString, BusyMasterTypeEnum.CostCenters)

                End If

                ' Produced lines carry PartyCode 0. Consumed lines set PartyCode to the material
                ' centre instead.
                udtSource.GridInfo(Icount).PartyCode = 0


                Dim udtMasterItem As New DEN21.NewMasterService.udtMasterItem
                ' Item units and conversion factors come from the target's item master through
                ' LoadItemInfo_Vch, not from the source row.
                udtMasterItem = C_NMS.LoadItemInfo_Vch(udtSource.GridInfo(Icount).ItemCode, "", False, 0, 9, Date.MinValue, 0, False, 0, False, False, 201, "", "", "", 1)


                udtSource.GridInfo(Icount).MainUnit = udtMasterItem.MainUnit
                udtSource.GridInfo(Icount).AltUnit = udtMasterItem.AltUnit
                udtSource.GridInfo(Icount).SubUnit = udtMasterItem.SubUnit
                udtSource.GridInfo(Icount).ConFAU = udtMasterItem.AltConFact


                udtSource.GridInfo(Icount).ItemName = udtMasterItem.Name
                udtSource.GridInfo(Icount).MatCentName = udtSource.MatCentName
                udtSource.GridInfo(Icount).PerUnitSelectionName = udtMasterItem.MainUnit
                ' The unit from CM3 is resolved or created, and its code serves as both
                ' GrdTag_UnitName and PerUnitSelection. PerUnitSelectionName, by contrast, is the
                ' item's main unit.
                udtSource.GridInfo(Icount).GrdTag_UnitName = CreateMasterAuto(RSTran2.Fields("CM3").Value.ToString, enm_Masters.Unit)

                udtSource.GridInfo(Icount).PerUnitSelection = udtSource.GridInfo(Icount).GrdTag_UnitName
                udtSource.GridInfo(Icount).ConFTypeAU = udtMasterItem.AltConType
                udtSource.GridInfo(Icount).ConFSU = udtMasterItem.SubConFact
                udtSource.GridInfo(Icount).ConFTypeSU = udtMasterItem.subConType
                ' Produced quantities are negated only for types 9, 10 and 11. Consumed lines
                ' below negate for 6 and 8 as well. The text value is converted to a number by the
                ' multiplication, so "5" becomes -5.
                If VchType = 9 Or VchType = 10 Or VchType = 11 Then
                    udtSource.GridInfo(Icount).MainQty = RSTran2.Fields("Value1").Value.ToString * -1
                    udtSource.GridInfo(Icount).AltQty = RSTran2.Fields("Value2").Value.ToString * -1
                Else
                    udtSource.GridInfo(Icount).MainQty = RSTran2.Fields("Value1").Value.ToString
                    udtSource.GridInfo(Icount).AltQty = RSTran2.Fields("Value2").Value.ToString
                End If

                ' SubQty copies AltQty, and since there is no free quantity, each PlusFreeQty and
                ' Bill quantity simply mirrors its plain quantity.
                udtSource.GridInfo(Icount).SubQty = udtSource.GridInfo(Icount).AltQty
                udtSource.GridInfo(Icount).MainQtyPlusFreeQty = udtSource.GridInfo(Icount).MainQty
                udtSource.GridInfo(Icount).AltQtyPlusFreeQty = udtSource.GridInfo(Icount).AltQty
                udtSource.GridInfo(Icount).SubQtyPlusFreeQty = udtSource.GridInfo(Icount).SubQty
                udtSource.GridInfo(Icount).BillMainQty = udtSource.GridInfo(Icount).MainQty
                udtSource.GridInfo(Icount).BillAltQty = udtSource.GridInfo(Icount).AltQty
                udtSource.GridInfo(Icount).BillSubQty = udtSource.GridInfo(Icount).SubQty


                ' D4 supplies the main-unit list price and the rate per unit. D3 fills both the
                ' alternate-unit and sub-unit list prices.
                udtSource.GridInfo(Icount).ListPrice = RSTran2.Fields("D4").Value.ToString
                udtSource.GridInfo(Icount).ListPriceMU = udtSource.GridInfo(Icount).ListPrice
                udtSource.GridInfo(Icount).ListPriceAU = RSTran2.Fields("D3").Value.ToString
                udtSource.GridInfo(Icount).ListPriceSU = RSTran2.Fields("D3").Value.ToString
                udtSource.GridInfo(Icount).RatePerUnit = RSTran2.Fields("D4").Value.ToString
                udtSource.GridInfo(Icount).ListPriceAllUnit = udtSource.GridInfo(Icount).RatePerUnit

                ' D2 is the net main-unit price. D3 again serves for both the alternate-unit and
                ' sub-unit net prices.
                udtSource.GridInfo(Icount).Price = RSTran2.Fields("D2").Value.ToString
                udtSource.GridInfo(Icount).NetPriceMU = udtSource.GridInfo(Icount).Price
                udtSource.GridInfo(Icount).NetPriceAU = RSTran2.Fields("D3").Value.ToString
                udtSource.GridInfo(Icount).NetPriceSU = RSTran2.Fields("D3").Value.ToString
                udtSource.GridInfo(Icount).NetPriceAllUnit = udtSource.GridInfo(Icount).Price


                ' Amount, AmtBeforeTax and NetAmt all start from D5. AmtBeforeTax is replaced by
                ' Value3 only when the line has a GST summary row.
                udtSource.GridInfo(Icount).Amount = RSTran2.Fields("D5").Value.ToString

                udtSource.GridInfo(Icount).AmtBeforeTax = RSTran2.Fields("D5").Value.ToString
                udtSource.GridInfo(Icount).ItemCostPriceBSundryAdjustment = udtSource.GridInfo(Icount).AmtBeforeTax
                udtSource.GridInfo(Icount).NetAmt = RSTran2.Fields("D5").Value.ToString
                udtSource.GridInfo(Icount).NetAmt_MultiCurr = udtSource.GridInfo(Icount).NetAmt


                Dim RSGST As New Recordset
                RSGST = New ADODB.Recordset
                If RSGST.State = ObjectStateEnum.adStateOpen Then RSGST.Close()
                RSGST.CursorLocation = CursorLocationEnum.adUseClient
                ' The GST summary is looked up by the renumbered line number, and only its first
                ' matching row is read.
                RSGST.Open("Select   * From VchGStSumItemWise " & _
                          "Where VchCode=" & RS.Fields("VchCode").Value.ToString & " and ItemSrNo=" & Icount + 1, _
                          BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                If RSGST.RecordCount > 0 Then
                    ' A line with a GST row takes its pre-tax amount from Value3, while Amount and
                    ' NetAmt stay at D5.
                    udtSource.GridInfo(Icount).AmtBeforeTax = RSTran2.Fields("Value3").Value.ToString
                    udtSource.GridInfo(Icount).AmtBeforTax_MultiCurr = udtSource.GridInfo(Icount).AmtBeforeTax


                    ' LocType "1" is treated as a single integrated rate, with TaxRate and the D14
                    ' amount. Any other value, including empty, splits into CGST (TaxRate, D14)
                    ' and SGST (TaxRate1, D34).
                    If RSGST.Fields("LocType").Value.ToString = "1" Then
                        udtSource.GridInfo(Icount).IGSTPer = RSGST.Fields("TaxRate").Value.ToString
                        udtSource.GridInfo(Icount).GSTIGST_AMT = RSTran2.Fields("D14").Value.ToString

                    Else
                        udtSource.GridInfo(Icount).CGSTPer = RSGST.Fields("TaxRate").Value.ToString
                        udtSource.GridInfo(Icount).SGSTPer = RSGST.Fields("TaxRate1").Value.ToString
                        udtSource.GridInfo(Icount).GSTCGST_AMT = RSTran2.Fields("D14").Value.ToString
                        udtSource.GridInfo(Icount).GSTSGST_AMT = RSTran2.Fields("D34").Value.ToString

                    End If
                    udtSource.GridInfo(Icount).IGSTAmt_MultiCurr = udtSource.GridInfo(Icount).GSTIGST_AMT
                    udtSource.GridInfo(Icount).CGSTAmt_MultiCurr = udtSource.GridInfo(Icount).GSTCGST_AMT
                    udtSource.GridInfo(Icount).SGSTAmt_MultiCurr = udtSource.GridInfo(Icount).GSTSGST_AMT
                    ' TaxAmt is forced to 0 on lines with GST; the tax lives only in the separate
                    ' CGST, SGST and IGST fields.
                    udtSource.GridInfo(Icount).TaxAmt = 0
                End If

                ' These mirror copies run for every line. On a line without a GST row they copy
                ' the defaults, so the rates and amounts stay 0.
                udtSource.GridInfo(Icount).GSTCGST = udtSource.GridInfo(Icount).CGSTPer
                udtSource.GridInfo(Icount).GSTSGST = udtSource.GridInfo(Icount).SGSTPer
                udtSource.GridInfo(Icount).GSTIGST = udtSource.GridInfo(Icount).IGSTPer
                udtSource.GridInfo(Icount).CGSTAmt = udtSource.GridInfo(Icount).GSTCGST_AMT
                udtSource.GridInfo(Icount).SGSTAmt = udtSource.GridInfo(Icount).GSTSGST_AMT
                udtSource.GridInfo(Icount).IGSTAmt = udtSource.GridInfo(Icount).GSTIGST_AMT

                udtSource.GridInfo(Icount).CurrencyCode = udtSource.CurrencyCode
                udtSource.GridInfo(Icount).CurrencyRate = udtSource.CurrencyRate


                Dim RSItemDesc As New Recordset
                RSItemDesc = New ADODB.Recordset
                If RSItemDesc.State = ObjectStateEnum.adStateOpen Then RSItemDesc.Close()
                RSItemDesc.CursorLocation = CursorLocationEnum.adUseClient
                ' ItemDesc rows are matched by the renumbered line number. When no row exists,
                ' Desc1 to Desc10 keep their defaults.
                RSItemDesc.Open("Select * From ItemDesc " & _
                                " Where VchCode=" & RS.Fields("VchCode").Value.ToString & " and SrNo=" & Icount + 1, BusyConn, _
                                      CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                If RSItemDesc.RecordCount > 0 Then
                    udtSource.GridInfo(Icount).Desc1 = RSItemDesc.Fields("Desc1").Value
                    udtSource.GridInfo(Icount).Desc2 = RSItemDesc.Fields("Desc2").Value
                    udtSource.GridInfo(Icount).Desc3 = RSItemDesc.Fields("Desc3").Value
                    udtSource.GridInfo(Icount).Desc4 = RSItemDesc.Fields("Desc4").Value
                    udtSource.GridInfo(Icount).Desc5 = RSItemDesc.Fields("Desc5").Value
                    udtSource.GridInfo(Icount).Desc6 = RSItemDesc.Fields("Desc6").Value
                    udtSource.GridInfo(Icount).Desc7 = RSItemDesc.Fields("Desc7").Value
                    udtSource.GridInfo(Icount).Desc8 = RSItemDesc.Fields("Desc8").Value
                    udtSource.GridInfo(Icount).Desc9 = RSItemDesc.Fields("Desc9").Value
                    udtSource.GridInfo(Icount).Desc10 = RSItemDesc.Fields("Desc10").Value
                End If

                ' binCounter never moves from 0, so each line gets exactly one bin entry, holding
                ' the line's whole quantity and value.
                Dim binCounter As Integer = 0
                udtSource.GridInfo(Icount).udtVchItemMCBinRef = Nothing
                ReDim Preserve udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter)
                udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).SrNo = 1
                udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).GridSrNo = Icount + 1
                udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).MCCode = udtSource.GridInfo(Icount).MatCentCode
                ' Both the source and target bin are the default bin of the line's material
                ' centre, as returned by MasterMC2BinDefCode.
                udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).TargetBin = C_MS.MasterMC2BinDefCode(udtSource.GridInfo(Icount).MatCentCode)

                udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).Bin = udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).TargetBin
                ' Types 9, 10 and 11 were negated when the quantity was read, so negating again
                ' gives the bin entry the source sign. A Value1 of 4 becomes -4 on the line and 4
                ' in the bin.
                If VchType = 9 Or VchType = 10 Or VchType = 11 Then
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).MainQty = udtSource.GridInfo(Icount).MainQtyPlusFreeQty * -1
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).AltQty = udtSource.GridInfo(Icount).AltQtyPlusFreeQty * -1
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).SubQty = udtSource.GridInfo(Icount).SubQtyPlusFreeQty * -1

                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).Amount = udtSource.GridInfo(Icount).Amount * -1
                    ' TotalDiscount is never assigned in this method, so the bin's Discount
                    ' carries whatever default the grid row holds.
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).Discount = udtSource.GridInfo(Icount).TotalDiscount * -1
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).NetAmt = udtSource.GridInfo(Icount).NetAmt * -1
                Else
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).MainQty = udtSource.GridInfo(Icount).MainQtyPlusFreeQty
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).AltQty = udtSource.GridInfo(Icount).AltQtyPlusFreeQty
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).SubQty = udtSource.GridInfo(Icount).SubQtyPlusFreeQty

                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).Amount = udtSource.GridInfo(Icount).Amount
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).Discount = udtSource.GridInfo(Icount).TotalDiscount
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).NetAmt = udtSource.GridInfo(Icount).NetAmt
                End If
                udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItmParameterRef = Nothing
                ' The parameter array starts with one empty slot (index 0), so the bin has a
                ' parameter array even when the item has no parameter rows.
                ReDim Preserve udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItmParameterRef(0)

                Dim RSPStk As New Recordset
                RSPStk = New ADODB.Recordset
                If RSPStk.State = ObjectStateEnum.adStateOpen Then RSPStk.Close()
                RSPStk.CursorLocation = CursorLocationEnum.adUseClient
                RSPStk.Open("Select   * From  ItemParamDet" & _
                 " Where VchCode=" & RS.Fields("VchCode").Value.ToString & " and VchItemSn=" & Icount + 1 & " Order By SrNo", BusyConn, _
                          CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                If RSPStk.RecordCount > 0 Then
                    ' The upper bound becomes RecordCount, which gives one slot more than there
                    ' are rows. With 3 rows, slots 0 to 2 are filled and slot 3 stays empty.
                    ReDim Preserve udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItmParameterRef(RSPStk.RecordCount)
                    Dim PC As Integer
                    PC = 0
                    Dim ParaMeterCode As Long = 0
                    Dim GridParameterA As Integer = 0
                    Dim GridParameterB As Integer = 0
                    Dim GridParameterC As Integer = 0



                    If RSPStk.RecordCount > 0 Then
                        ' The values left in GridParameterA, B, C and ParaMeterCode after this
                        ' call decide, column by column, whether the source text is stored as-is
                        ' or mapped to a parameter master code.
                        ObjMasterConfig.GetParamGrpConfig(udtSource.GridInfo(Icount).ItemCode, GridParameterA, GridParameterB, GridParameterC, 0, 0, ParaMeterCode)
                    End If

                    Do While Not RSPStk.EOF
                        With udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItmParameterRef(PC)
                            .ItemSrno = Icount + 1
                            .Srno = PC + 1
                            .MainQty = RSPStk.Fields("Value1").Value
                            .AltQty = RSPStk.Fields("Value2").Value
                            ' Parameter quantities are stored as absolute values whatever the
                            ' voucher type, so -3 becomes 3. The line and bin quantities above
                            ' keep their signs.
                            If .MainQty < 0 Then
                                .MainQty = .MainQty * -1
                            End If
                            If .AltQty < 0 Then
                                .AltQty = .AltQty * -1
                            End If
                            .SubQty = .AltQty

                            .ItemCode = udtSource.GridInfo(Icount).ItemCode
                            ' Party was set equal to MatCent in the header, so MasterCode1 and
                            ' MasterCode2 end up holding the same code in either branch.
                            If VchType = 8 Then
                                .MasterCode1 = udtSource.Party
                                .MasterCode2 = udtSource.MatCent
                            Else
                                .MasterCode1 = udtSource.MatCent
                                .MasterCode2 = udtSource.Party
                            End If
                            .SupplierName = udtSource.Party
                            .TargetMcCode = .MasterCode2
                            ' BinCode and TargetBinCode are the default bins of MasterCode1 and
                            ' MasterCode2 respectively.
                            .BinCode = C_MS.MasterMC2BinDefCode(.MasterCode1)

                            .TargetBinCode = C_MS.MasterMC2BinDefCode(.TargetMcCode)

                            ' A 0 flag stores the C1 text unchanged in Para1. Otherwise the text
                            ' is mapped to a code within parameter group ParaMeterCode. C2 and C3
                            ' follow the same rule for Para2 and Para3.
                            If GridParameterA = 0 Then
                                .Para1 = (RSPStk.Fields("C1").Value)
                            Else

                                .Para1 = ObjMasterConfig.MasterParameterName2Code(RSPStk.Fields("C1").Value, 1, ParaMeterCode)
                            End If
                            If GridParameterB = 0 Then
                                .Para2 = (RSPStk.Fields("C2").Value)
                            Else
                                .Para2 = ObjMasterConfig.MasterParameterName2Code(RSPStk.Fields("C2").Value, 2, ParaMeterCode)
                            End If
                            If GridParameterC = 0 Then
                                .Para3 = (RSPStk.Fields("C3").Value)
                            Else
                                .Para3 = ObjMasterConfig.MasterParameterName2Code(RSPStk.Fields("C3").Value, 3, ParaMeterCode)
                            End If

                            .BCN = RSPStk.Fields("BCN").Value
                            ' Each parameter row uses the trimmed source voucher number as its lot
                            ' number, and its BCN as both tracking ID and tracking number.
                            .LotNo = RS.Fields("VchNo").Value.ToString.Trim

                            .TrackingID = .BCN
                            .TrackingNo = .BCN

                            .MainPrice = RSPStk.Fields("D1").Value
                            .AltPrice = RSPStk.Fields("D2").Value
                            .SubPrice = .AltPrice

                            .ListPrice = .MainPrice
                            ' V1, V3 and V5 are quantity times price for the main, alternate and
                            ' sub units. Amount is first set to the same product, but D5
                            ' overwrites it below. For a quantity of 2 at 10, V1 is 20, while
                            ' Amount ends up equal to D5.
                            .Amount = .MainQty * .MainPrice
                            .V1 = .MainQty * .MainPrice
                            .V3 = .AltQty * .AltPrice
                            .V4 = .MainPrice
                            .V5 = .SubQty * .SubPrice

                            .MRP = RSPStk.Fields("D3").Value
                            .SalePrice1 = RSPStk.Fields("D4").Value
                            ' A sale price of 0 falls back to the MRP from D3.
                            If .SalePrice1 = 0 Then
                                .SalePrice1 = .MRP
                            End If
                            .Amount = RSPStk.Fields("D5").Value
                        End With
                        PC = PC + 1
                        RSPStk.MoveNext()
                    Loop

                End If

                udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef = Nothing
                Dim RSSRNo As New Recordset
                RSSRNo = New ADODB.Recordset
                If RSSRNo.State = ObjectStateEnum.adStateOpen Then RSSRNo.Close()
                RSSRNo.CursorLocation = CursorLocationEnum.adUseClient
                ' Serial rows are matched on VchItemSN equal to the line's SrNo and come back in
                ' GridSN order.
                RSSRNo.Open("Select   * From  ItemSerialNo" & _
                " Where VchCode=" & RS.Fields("VchCode").Value.ToString & " and VchItemSN=" & udtSource.GridInfo(Icount).SrNo & " Order By GridSN", BusyConn, _
                         CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)

                ' ReDim without Preserve replaces the array, giving RecordCount + 1 slots. With no
                ' serial rows there is one empty slot; with 2 rows, slots 0 and 1 are filled.
                ReDim udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSSRNo.RecordCount)
                Dim RSC As Integer = 0
                Do While Not RSSRNo.EOF
                    ' The voucher fields of each serial row are cleared. Its material centre and
                    ' bin are copied from the line's single bin entry.
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).VchCode = 0
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).VchType = 0
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).VchNo = ""
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).Dated = RSSRNo.Fields("date").Value
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).ItemCode = udtSource.GridInfo(Icount).ItemCode
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).MCCode = udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).MCCode
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).BINCode = udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).Bin
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).VchItemSN = RSSRNo.Fields("VchItemSN").Value
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).GridSN = RSSRNo.Fields("GridSN").Value
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).MRP = RSSRNo.Fields("D3").Value
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).MainAfterDiscount = 0
                    ' D1 supplies MainAmount, MainPrice, v1 and v5, while D2 supplies the
                    ' alternate and sub prices.
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).MainAmount = RSSRNo.Fields("D1").Value
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).SerialNum = RSSRNo.Fields("SerialNo").Value.ToString.Trim
                    ' MainUnit and AltUnit take the Value1 and Value2 quantities, and SubUnit
                    ' repeats Value2.
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).MainUnit = RSSRNo.Fields("Value1").Value
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).AltUnit = RSSRNo.Fields("Value2").Value
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).SubUnit = RSSRNo.Fields("Value2").Value

                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).MainPrice = RSSRNo.Fields("D1").Value
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).AltPrice = RSSRNo.Fields("D2").Value
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).SubPrice = RSSRNo.Fields("D2").Value
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).v1 = RSSRNo.Fields("D1").Value
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).v5 = RSSRNo.Fields("D1").Value

                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).Desc1 = RSSRNo.Fields("C1").Value
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).Desc2 = RSSRNo.Fields("C2").Value
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).Desc3 = RSSRNo.Fields("C3").Value
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).Desc4 = RSSRNo.Fields("C4").Value
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).Desc5 = RSSRNo.Fields("C5").Value
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).Desc6 = RSSRNo.Fields("C6").Value
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).Desc7 = RSSRNo.Fields("C7").Value
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).Desc8 = RSSRNo.Fields("C8").Value
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).Desc9 = RSSRNo.Fields("C9").Value
                    udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).Desc10 = RSSRNo.Fields("C10").Value
                    RSC = RSC + 1
                    RSSRNo.MoveNext()
                Loop

                udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemBatchRef = Nothing

                ' As with parameters, the batch array starts with one empty slot, so the bin
                ' always has a batch array.
                ReDim Preserve udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemBatchRef(0)

                Dim RS2a As New Recordset
                RS2a = New ADODB.Recordset
                If RS2a.State = ObjectStateEnum.adStateOpen Then RS2a.Close()
                RS2a.CursorLocation = CursorLocationEnum.adUseClient
                ' Only Tran3 rows with RecType 2 are read as batches, matched by the line's SrNo
                ' and kept in SrNo order.
                RS2a.Open("Select   * From  Tran3 " & _
                            " Where RecType=2 and  VchCode=" & RS.Fields("VchCode").Value.ToString & _
                            " and ItemSrNo=" & udtSource.GridInfo(Icount).SrNo & " Order By SrNo", BusyConn, _
                          CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                If RS2a.RecordCount > 0 Then
                    ' The array is resized to RecordCount + 1 slots, leaving the last one empty.
                    ReDim Preserve udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemBatchRef(RS2a.RecordCount)
                    Dim CountStk As Integer
                    CountStk = 0
                    Do While Not RS2a.EOF
                        With udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).udtItemBatchRef(CountStk)
                            .ItemSrno = Icount + 1
                            .Srno = CountStk + 1
                            .Vchtype = VchType
                            .VchNo = udtSource.Vchno
                            ' Balance2 supplies every batch price: main, alternate, sub, list and
                            ' sale price.
                            .AltPrice = RS2a.Fields("Balance2").Value
                            .AltQty = RS2a.Fields("Value2").Value
                            .SubPrice = RS2a.Fields("Balance2").Value
                            .SubQty = RS2a.Fields("Value2").Value
                            .AutoNumber = 0
                            .BatchNo = RS2a.Fields("No").Value.ToString.Trim
                            .BinCode = udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).Bin
                            .Dated = RS2a.Fields("date").Value
                            .Discount = 0
                            .DrugLic1 = ""
                            .DrugLic2 = ""
                            .ExpDated = RS2a.Fields("Duedate").Value
                            .MainQty = RS2a.Fields("Value1").Value
                            .MainPrice = RS2a.Fields("Balance2").Value
                            .ListPrice = RS2a.Fields("Balance2").Value

                            ' FormatNumber rounds the product to three decimals as text. A
                            ' quantity of 2 at 12.5 gives "25.000", and the same value feeds V1,
                            ' V3, V4 and V5.
                            .GrdAmount = FormatNumber(.MainQty * .MainPrice, 3)
                            .GrdPrice = .MainPrice
                            .ManufactureName = 0
                            .Markup = 0


                            ' In a batch row, MasterCode2 is the item and MasterCode1 is the bin
                            ' entry's material centre, the reverse of the parameter rows' use of
                            ' these fields.
                            .MasterCode2 = udtSource.GridInfo(Icount).ItemCode
                            .MasterCode1 = udtSource.GridInfo(Icount).udtVchItemMCBinRef(binCounter).MCCode

                            ' Status 1, 2 and 3 map to New, Adj. and Append Batch. Any other
                            ' status leaves Method unset.
                            If RS2a.Fields("Status").Value = 1 Then
                                .Method = "New Batch"
                            ElseIf RS2a.Fields("Status").Value = 2 Then
                                .Method = "Adj. Batch"
                            ElseIf RS2a.Fields("Status").Value = 3 Then
                                .Method = "Append Batch"
                            End If
                            .MfgDated = RS2a.Fields("Mfgdate").Value


                            .MRP = RS2a.Fields("Balance3").Value
                            .SalePrice1 = RS2a.Fields("Balance2").Value
                            .Narration = RS2a.Fields("Narration").Value

                            ' The batch Srno set from CountStk above is replaced here by the
                            ' source SrNo.
                            .Srno = RS2a.Fields("SrNo").Value
                            .SupplierName = 0
                            .V1 = .GrdAmount
                            .V2 = .SalePrice1
                            .V3 = .GrdAmount
                            .V4 = .GrdAmount
                            .V5 = .GrdAmount

                        End With
                        CountStk = CountStk + 1
                        RS2a.MoveNext()
                    Loop
                End If
                Icount = Icount + 1
                RSTran2.MoveNext()
            Loop

            ' NullEntry marks a voucher with no produced lines. Any consumed line clears it, and
            ' it decides whether AfterSaveRegenerate runs after the save.
            Dim NullEntry As Boolean = False
            If Icount = 0 Then
                NullEntry = True

            End If


            ' The produced-line recordset is closed so the same object can be reopened for the
            ' consumed lines.
            If RSTran2.State = ObjectStateEnum.adStateOpen Then RSTran2.Close()
            If VchType = 8 Or VchType = 6 Then
                ' This query reads consumed lines: RecType 2 or 7 with SrNo above 1000, in SrNo
                ' order.
                RSTran2.Open("Select * From Tran2 " & _
                              " Where RecType In (2,7) and SrNo>1000 and VchCode=" & RS.Fields("VchCode").Value.ToString & " Order by Srno", _
                              BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
            Else
                RSTran2.Open("Select * From Tran2 " & _
                              " Where RecType In (2,7) and SrNo>1000 and VchCode=" & RS.Fields("VchCode").Value.ToString & " Order by Srno", _
                              BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)

            End If

            Icount = 0
            Do While Not RSTran2.EOF

                ' Consumed lines are renumbered from 1001, so slot 0 is 1001. Every child lookup
                ' below uses this number, which matches the source only when consumed lines run
                ' 1001, 1002 and so on without gaps.
                udtSource.GridInfoConsumed(Icount).SrNo = Icount + 1001
                udtSource.GridInfoConsumed(Icount).ItemCode = C_MS.MasterName2Code(BusyMasterCode2Name(RSTran2.Fields("MasterCode1").Value.ToString), BusyMasterTypeEnum.Items, 0)

                If udtSource.GridInfoConsumed(Icount).ItemCode = 0 Then
                    ErrStr = "Item Master Not Found At SrNo " & Icount + 1001 & " (Name : " & BusyMasterCode2Name(RSTran2.Fields("MasterCode1").Value.ToString) & ")"
                    GoTo ExitLine
                End If

                udtSource.GridInfoConsumed(Icount).VchType = udtSource.VchType
                udtSource.GridInfoConsumed(Icount).VchDate = udtSource.VchDate
                udtSource.GridInfoConsumed(Icount).VchDualDate = udtSource.VchDate
                udtSource.GridInfoConsumed(Icount).Vchno = udtSource.Vchno
                ' The consumed line's material centre is the header Party, which equals MatCent,
                ' unless item-level material centres replace it from MasterCode2.
                udtSource.GridInfoConsumed(Icount).MatCentCode = udtSource.Party
                If UdtInvConfig.udtInvMultiGodownDet.EnableItemLevelMC = True Then
                    udtSource.GridInfoConsumed(Icount).MatCentCode = CreateMasterAuto(RSTran2.Fields("MasterCode2").Value.ToString, BusyMasterTypeEnum.CostCenters)

                End If

                ' PartyCode, not MatCentCode, feeds the bin entry below. The bin's material centre
                ' therefore stays the header centre even when an item-level centre is set.
                udtSource.GridInfoConsumed(Icount).PartyCode = udtSource.MatCent

                Dim udtMasterItem As New DEN21.NewMasterService.udtMasterItem
                udtMasterItem = C_NMS.LoadItemInfo_Vch(udtSource.GridInfoConsumed(Icount).ItemCode, "", False, 0, 9, Date.MinValue, 0, False, 0, False, False, 201, "", "", "", 1)

                udtSource.GridInfoConsumed(Icount).MainUnit = udtMasterItem.MainUnit
                udtSource.GridInfoConsumed(Icount).AltUnit = udtMasterItem.AltUnit
                udtSource.GridInfoConsumed(Icount).SubUnit = udtMasterItem.SubUnit
                udtSource.GridInfoConsumed(Icount).ConFAU = udtMasterItem.AltConFact

                udtSource.GridInfoConsumed(Icount).ItemName = udtMasterItem.Name
                udtSource.GridInfoConsumed(Icount).MatCentName = udtSource.MatCentName
                udtSource.GridInfoConsumed(Icount).PerUnitSelectionName = udtMasterItem.MainUnit
                udtSource.GridInfoConsumed(Icount).GrdTag_UnitName = CreateMasterAuto(RSTran2.Fields("CM3").Value.ToString, enm_Masters.Unit)

                udtSource.GridInfoConsumed(Icount).PerUnitSelection = udtSource.GridInfoConsumed(Icount).GrdTag_UnitName
                udtSource.GridInfoConsumed(Icount).ConFTypeAU = udtMasterItem.AltConType
                udtSource.GridInfoConsumed(Icount).ConFSU = udtMasterItem.SubConFact
                udtSource.GridInfoConsumed(Icount).ConFTypeSU = udtMasterItem.subConType
                ' Consumed quantities are also negated for types 6 and 8, unlike produced ones, so
                ' a type 8 Value1 of 5 is stored as -5 here.
                If VchType = 6 Or VchType = 8 Or VchType = 9 Or VchType = 10 Or VchType = 11 Then
                    udtSource.GridInfoConsumed(Icount).MainQty = RSTran2.Fields("Value1").Value.ToString * -1
                    udtSource.GridInfoConsumed(Icount).AltQty = RSTran2.Fields("Value2").Value.ToString * -1
                Else
                    udtSource.GridInfoConsumed(Icount).MainQty = RSTran2.Fields("Value1").Value.ToString
                    udtSource.GridInfoConsumed(Icount).AltQty = RSTran2.Fields("Value2").Value.ToString
                End If

                udtSource.GridInfoConsumed(Icount).SubQty = udtSource.GridInfoConsumed(Icount).AltQty
                udtSource.GridInfoConsumed(Icount).MainQtyPlusFreeQty = udtSource.GridInfoConsumed(Icount).MainQty
                udtSource.GridInfoConsumed(Icount).AltQtyPlusFreeQty = udtSource.GridInfoConsumed(Icount).AltQty
                udtSource.GridInfoConsumed(Icount).SubQtyPlusFreeQty = udtSource.GridInfoConsumed(Icount).SubQty
                udtSource.GridInfoConsumed(Icount).BillMainQty = udtSource.GridInfoConsumed(Icount).MainQty
                udtSource.GridInfoConsumed(Icount).BillAltQty = udtSource.GridInfoConsumed(Icount).AltQty
                udtSource.GridInfoConsumed(Icount).BillSubQty = udtSource.GridInfoConsumed(Icount).SubQty


                udtSource.GridInfoConsumed(Icount).ListPrice = RSTran2.Fields("D4").Value.ToString
                udtSource.GridInfoConsumed(Icount).ListPriceMU = udtSource.GridInfoConsumed(Icount).ListPrice
                udtSource.GridInfoConsumed(Icount).ListPriceAU = RSTran2.Fields("D3").Value.ToString
                udtSource.GridInfoConsumed(Icount).ListPriceSU = RSTran2.Fields("D3").Value.ToString
                udtSource.GridInfoConsumed(Icount).RatePerUnit = RSTran2.Fields("D4").Value.ToString
                udtSource.GridInfoConsumed(Icount).ListPriceAllUnit = udtSource.GridInfoConsumed(Icount).RatePerUnit

                udtSource.GridInfoConsumed(Icount).Price = RSTran2.Fields("D2").Value.ToString
                udtSource.GridInfoConsumed(Icount).NetPriceMU = udtSource.GridInfoConsumed(Icount).Price
                udtSource.GridInfoConsumed(Icount).NetPriceAU = RSTran2.Fields("D3").Value.ToString
                udtSource.GridInfoConsumed(Icount).NetPriceSU = RSTran2.Fields("D3").Value.ToString
                udtSource.GridInfoConsumed(Icount).NetPriceAllUnit = udtSource.GridInfoConsumed(Icount).Price


                udtSource.GridInfoConsumed(Icount).Amount = RSTran2.Fields("D5").Value.ToString

                udtSource.GridInfoConsumed(Icount).AmtBeforeTax = RSTran2.Fields("D5").Value.ToString

                udtSource.GridInfoConsumed(Icount).ItemCostPriceBSundryAdjustment = udtSource.GridInfoConsumed(Icount).AmtBeforeTax
                udtSource.GridInfoConsumed(Icount).NetAmt = RSTran2.Fields("D5").Value.ToString
                udtSource.GridInfoConsumed(Icount).NetAmt_MultiCurr = udtSource.GridInfoConsumed(Icount).NetAmt


                Dim RSGST As New Recordset
                RSGST = New ADODB.Recordset
                If RSGST.State = ObjectStateEnum.adStateOpen Then RSGST.Close()
                RSGST.CursorLocation = CursorLocationEnum.adUseClient
                RSGST.Open("Select   * From VchGStSumItemWise " & _
                          "Where VchCode=" & RS.Fields("VchCode").Value.ToString & " and ItemSrNo=" & udtSource.GridInfoConsumed(Icount).SrNo, BusyConn, _
                          CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                If RSGST.RecordCount > 0 Then
                    ' As for produced lines, Value3 replaces the D5 pre-tax amount only when a GST
                    ' summary row exists for SrNo 1001 onward.
                    udtSource.GridInfoConsumed(Icount).AmtBeforeTax = RSTran2.Fields("Value3").Value.ToString
                    udtSource.GridInfoConsumed(Icount).AmtBeforTax_MultiCurr = udtSource.GridInfoConsumed(Icount).AmtBeforeTax


                    If RSGST.Fields("LocType").Value.ToString = "1" Then
                        udtSource.GridInfoConsumed(Icount).IGSTPer = RSGST.Fields("TaxRate").Value.ToString
                        udtSource.GridInfoConsumed(Icount).GSTIGST_AMT = RSTran2.Fields("D14").Value.ToString
                    Else
                        udtSource.GridInfoConsumed(Icount).CGSTPer = RSGST.Fields("TaxRate").Value.ToString
                        udtSource.GridInfoConsumed(Icount).SGSTPer = RSGST.Fields("TaxRate1").Value.ToString
                        udtSource.GridInfoConsumed(Icount).GSTCGST_AMT = RSTran2.Fields("D14").Value.ToString
                        udtSource.GridInfoConsumed(Icount).GSTSGST_AMT = RSTran2.Fields("D34").Value.ToString
                    End If
                    udtSource.GridInfoConsumed(Icount).IGSTAmt_MultiCurr = udtSource.GridInfoConsumed(Icount).GSTIGST_AMT
                    udtSource.GridInfoConsumed(Icount).CGSTAmt_MultiCurr = udtSource.GridInfoConsumed(Icount).GSTCGST_AMT
                    udtSource.GridInfoConsumed(Icount).SGSTAmt_MultiCurr = udtSource.GridInfoConsumed(Icount).GSTSGST_AMT
                    udtSource.GridInfoConsumed(Icount).TaxAmt = 0
                End If
                udtSource.GridInfoConsumed(Icount).GSTCGST = udtSource.GridInfoConsumed(Icount).CGSTPer
                udtSource.GridInfoConsumed(Icount).GSTSGST = udtSource.GridInfoConsumed(Icount).SGSTPer
                udtSource.GridInfoConsumed(Icount).GSTIGST = udtSource.GridInfoConsumed(Icount).IGSTPer
                udtSource.GridInfoConsumed(Icount).CGSTAmt = udtSource.GridInfoConsumed(Icount).GSTCGST_AMT
                udtSource.GridInfoConsumed(Icount).SGSTAmt = udtSource.GridInfoConsumed(Icount).GSTSGST_AMT
                udtSource.GridInfoConsumed(Icount).IGSTAmt = udtSource.GridInfoConsumed(Icount).GSTIGST_AMT

                udtSource.GridInfoConsumed(Icount).CurrencyCode = udtSource.CurrencyCode
                udtSource.GridInfoConsumed(Icount).CurrencyRate = udtSource.CurrencyRate

                ' Reaching this point on any consumed line means the voucher has at least one
                ' item, so regeneration after the save is allowed.
                NullEntry = False

                Dim RSItemDesc As New Recordset
                RSItemDesc = New ADODB.Recordset
                If RSItemDesc.State = ObjectStateEnum.adStateOpen Then RSItemDesc.Close()
                RSItemDesc.CursorLocation = CursorLocationEnum.adUseClient
                RSItemDesc.Open("Select * From ItemDesc " & _
                                " Where VchCode=" & RS.Fields("VchCode").Value.ToString & " and SrNo=" & udtSource.GridInfoConsumed(Icount).SrNo, BusyConn, _
                                      CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                If RSItemDesc.RecordCount > 0 Then

                    udtSource.GridInfoConsumed(Icount).Desc1 = RSItemDesc.Fields("Desc1").Value
                    udtSource.GridInfoConsumed(Icount).Desc2 = RSItemDesc.Fields("Desc2").Value
                    udtSource.GridInfoConsumed(Icount).Desc3 = RSItemDesc.Fields("Desc3").Value
                    udtSource.GridInfoConsumed(Icount).Desc4 = RSItemDesc.Fields("Desc4").Value
                    udtSource.GridInfoConsumed(Icount).Desc5 = RSItemDesc.Fields("Desc5").Value
                    udtSource.GridInfoConsumed(Icount).Desc6 = RSItemDesc.Fields("Desc6").Value
                    udtSource.GridInfoConsumed(Icount).Desc7 = RSItemDesc.Fields("Desc7").Value
                    udtSource.GridInfoConsumed(Icount).Desc8 = RSItemDesc.Fields("Desc8").Value
                    udtSource.GridInfoConsumed(Icount).Desc9 = RSItemDesc.Fields("Desc9").Value
                    udtSource.GridInfoConsumed(Icount).Desc10 = RSItemDesc.Fields("Desc10").Value
                End If

                Dim binCounter As Integer = 0
                udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef = Nothing
                ReDim Preserve udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter)
                udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).SrNo = 1
                udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).GridSrNo = udtSource.GridInfoConsumed(Icount).SrNo
                ' The bin entry's centre and both its bins come from PartyCode, that is the header
                ' material centre and its default bin.
                udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).MCCode = udtSource.GridInfoConsumed(Icount).PartyCode
                udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).TargetBin = C_MS.MasterMC2BinDefCode(udtSource.GridInfoConsumed(Icount).PartyCode)
                udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).Bin = udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).TargetBin
                If VchType = 6 Or VchType = 8 Or VchType = 9 Or VchType = 10 Or VchType = 11 Then
                    ' Consumed rows were negated above for types 6, 8, 9, 10 and 11, so negating
                    ' again gives the bin entry the source sign back. A source Value1 of -20 ends
                    ' as -20 in the bin entry.
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).MainQty = udtSource.GridInfoConsumed(Icount).MainQtyPlusFreeQty * -1
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).AltQty = udtSource.GridInfoConsumed(Icount).AltQtyPlusFreeQty * -1
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).SubQty = udtSource.GridInfoConsumed(Icount).SubQtyPlusFreeQty * -1
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).Amount = udtSource.GridInfoConsumed(Icount).Amount * -1
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).Discount = udtSource.GridInfoConsumed(Icount).TotalDiscount * -1
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).NetAmt = udtSource.GridInfoConsumed(Icount).NetAmt * -1
                Else
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).MainQty = udtSource.GridInfoConsumed(Icount).MainQtyPlusFreeQty
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).AltQty = udtSource.GridInfoConsumed(Icount).AltQtyPlusFreeQty
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).SubQty = udtSource.GridInfoConsumed(Icount).SubQtyPlusFreeQty
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).Amount = udtSource.GridInfoConsumed(Icount).Amount
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).Discount = udtSource.GridInfoConsumed(Icount).TotalDiscount
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).NetAmt = udtSource.GridInfoConsumed(Icount).NetAmt
                End If

                udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItmParameterRef = Nothing
                ReDim Preserve udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItmParameterRef(0)

                Dim RSPStk As New Recordset
                RSPStk = New ADODB.Recordset
                If RSPStk.State = ObjectStateEnum.adStateOpen Then RSPStk.Close()
                RSPStk.CursorLocation = CursorLocationEnum.adUseClient
                RSPStk.Open("Select   * From  ItemParamDet" & _
                          " Where VchCode=" & RS.Fields("VchCode").Value.ToString & " and VchItemSn=" & udtSource.GridInfoConsumed(Icount).SrNo & " Order By SrNo", BusyConn, _
                          CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                If RSPStk.RecordCount > 0 Then
                    ReDim Preserve udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItmParameterRef(RSPStk.RecordCount)


                    Dim PC As Integer
                    PC = 0
                    Dim ParaMeterCode As Long = 0

                    Dim GridParameterA As Integer = 0
                    Dim GridParameterB As Integer = 0
                    Dim GridParameterC As Integer = 0


                    ' Parameter mapping for consumed items works as for produced items, reading
                    ' the group configuration of this line's own item.
                    If RSPStk.RecordCount > 0 Then
                        ObjMasterConfig.GetParamGrpConfig(udtSource.GridInfoConsumed(Icount).ItemCode, GridParameterA, GridParameterB, GridParameterC, 0, 0, ParaMeterCode)
                    End If

                    Do While Not RSPStk.EOF
                        With udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItmParameterRef(PC)
                            .ItemSrno = udtSource.GridInfoConsumed(Icount).SrNo
                            .Srno = PC + 1
                            .MainQty = RSPStk.Fields("Value1").Value
                            .AltQty = RSPStk.Fields("Value2").Value
                            If .MainQty < 0 Then
                                .MainQty = .MainQty * -1
                            End If
                            If .AltQty < 0 Then
                                .AltQty = .AltQty * -1
                            End If
                            .SubQty = .AltQty
                            .ItemCode = udtSource.GridInfoConsumed(Icount).ItemCode
                            If VchType = 8 Then
                                .MasterCode1 = udtSource.MatCent
                                .MasterCode2 = udtSource.Party
                            Else
                                .MasterCode1 = udtSource.MatCent
                                .MasterCode2 = udtSource.Party
                            End If
                            .SupplierName = udtSource.Party
                            ' Unlike produced lines, the target centre and both bins are taken
                            ' from this line's bin entry rather than looked up again.
                            .TargetMcCode = udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).MCCode
                            .BinCode = udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).Bin
                            .TargetBinCode = udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).TargetBin
                            'Managing Parameter Name Existing
                            If GridParameterA = 0 Then
                                .Para1 = (RSPStk.Fields("C1").Value)
                            Else

                                .Para1 = ObjMasterConfig.MasterParameterName2Code(RSPStk.Fields("C1").Value, 1, ParaMeterCode)
                            End If
                            If GridParameterB = 0 Then
                                .Para2 = (RSPStk.Fields("C2").Value)
                            Else
                                .Para2 = ObjMasterConfig.MasterParameterName2Code(RSPStk.Fields("C2").Value, 2, ParaMeterCode)
                            End If
                            If GridParameterC = 0 Then
                                .Para3 = (RSPStk.Fields("C3").Value)
                            Else
                                .Para3 = ObjMasterConfig.MasterParameterName2Code(RSPStk.Fields("C3").Value, 3, ParaMeterCode)
                            End If

                            .BCN = RSPStk.Fields("BCN").Value
                            .LotNo = RS.Fields("VchNo").Value.ToString.Trim
                            .TrackingID = .BCN
                            .TrackingNo = .BCN

                            .MainPrice = RSPStk.Fields("D1").Value
                            .AltPrice = RSPStk.Fields("D2").Value
                            .SubPrice = .AltPrice

                            .ListPrice = .MainPrice
                            .Amount = .MainQty * .MainPrice
                            .V1 = .MainQty * .MainPrice
                            .V3 = .AltQty * .AltPrice
                            .V4 = .MainPrice
                            .V5 = .SubQty * .SubPrice

                            .MRP = RSPStk.Fields("D3").Value
                            .SalePrice1 = RSPStk.Fields("D4").Value
                            If .SalePrice1 = 0 Then
                                .SalePrice1 = .MRP
                            End If
                            .Amount = RSPStk.Fields("D5").Value

                        End With
                        PC = PC + 1
                        RSPStk.MoveNext()
                    Loop

                End If

                udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef = Nothing
                Dim RSSRNo As New Recordset
                RSSRNo = New ADODB.Recordset
                If RSSRNo.State = ObjectStateEnum.adStateOpen Then RSSRNo.Close()
                RSSRNo.CursorLocation = CursorLocationEnum.adUseClient
                RSSRNo.Open("Select   * From  ItemSerialNo" & _
                " Where VchCode=" & RS.Fields("VchCode").Value.ToString & " and VchItemSN=" & udtSource.GridInfoConsumed(Icount).SrNo & " Order By GridSN", BusyConn, _
                         CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)

                ' The serial array is replaced with RecordCount + 1 slots, the same sizing as for
                ' produced lines.
                ReDim udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSSRNo.RecordCount)
                Dim RSC As Integer = 0
                Do While Not RSSRNo.EOF
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).VchCode = 0
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).VchType = 0
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).VchNo = ""
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).Dated = RSSRNo.Fields("date").Value
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).ItemCode = udtSource.GridInfoConsumed(Icount).ItemCode
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).MCCode = udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).MCCode
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).BINCode = udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).Bin
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).VchItemSN = RSSRNo.Fields("VchItemSN").Value
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).GridSN = RSSRNo.Fields("GridSN").Value
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).MRP = RSSRNo.Fields("D3").Value
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).MainAfterDiscount = 0
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).MainAmount = RSSRNo.Fields("D1").Value
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).SerialNum = RSSRNo.Fields("SerialNo").Value.ToString.Trim
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).MainUnit = RSSRNo.Fields("Value1").Value
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).AltUnit = RSSRNo.Fields("Value2").Value
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).SubUnit = RSSRNo.Fields("Value2").Value

                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).MainPrice = RSSRNo.Fields("D1").Value
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).AltPrice = RSSRNo.Fields("D2").Value
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).SubPrice = RSSRNo.Fields("D2").Value
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).v1 = RSSRNo.Fields("D1").Value
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).v5 = RSSRNo.Fields("D1").Value

                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).Desc1 = RSSRNo.Fields("C1").Value
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).Desc2 = RSSRNo.Fields("C2").Value
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).Desc3 = RSSRNo.Fields("C3").Value
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).Desc4 = RSSRNo.Fields("C4").Value
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).Desc5 = RSSRNo.Fields("C5").Value
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).Desc6 = RSSRNo.Fields("C6").Value
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).Desc7 = RSSRNo.Fields("C7").Value
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).Desc8 = RSSRNo.Fields("C8").Value
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).Desc9 = RSSRNo.Fields("C9").Value
                    udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemSRNoRef(RSC).Desc10 = RSSRNo.Fields("C10").Value
                    RSC = RSC + 1
                    RSSRNo.MoveNext()
                Loop


                udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemBatchRef = Nothing

                ReDim Preserve udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemBatchRef(0)


                Dim RS2a As New Recordset
                RS2a = New ADODB.Recordset
                If RS2a.State = ObjectStateEnum.adStateOpen Then RS2a.Close()
                RS2a.CursorLocation = CursorLocationEnum.adUseClient
                RS2a.Open("Select   * From  Tran3 " & _
                            " Where RecType=2 and  VchCode=" & RS.Fields("VchCode").Value.ToString & _
                            " and ItemSrNo=" & udtSource.GridInfoConsumed(Icount).SrNo & " Order By SrNo", BusyConn, _
                          CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                If RS2a.RecordCount > 0 Then
                    ' The batch array gets RecordCount + 1 slots, keyed by the consumed SrNo from
                    ' 1001.
                    ReDim Preserve udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemBatchRef(RS2a.RecordCount)
                    Dim CountStk As Integer
                    CountStk = 0
                    Do While Not RS2a.EOF
                        With udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).udtItemBatchRef(CountStk)
                            .ItemSrno = udtSource.GridInfoConsumed(Icount).SrNo
                            .Srno = CountStk + 1
                            .Vchtype = VchType
                            .VchNo = udtSource.Vchno
                            .AltPrice = RS2a.Fields("Balance2").Value
                            .AltQty = RS2a.Fields("Value2").Value
                            .SubPrice = RS2a.Fields("Balance2").Value
                            .SubQty = RS2a.Fields("Value2").Value
                            .AutoNumber = 0
                            .BatchNo = RS2a.Fields("No").Value.ToString.Trim
                            .BinCode = udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).Bin
                            .Dated = RS2a.Fields("date").Value
                            .Discount = 0
                            .DrugLic1 = ""
                            .DrugLic2 = ""
                            .ExpDated = RS2a.Fields("Duedate").Value
                            .MainQty = RS2a.Fields("Value1").Value
                            .MainPrice = RS2a.Fields("Balance2").Value
                            .ListPrice = RS2a.Fields("Balance2").Value

                            .GrdAmount = FormatNumber(.MainQty * .MainPrice, 3)
                            .GrdPrice = .MainPrice
                            .ManufactureName = 0
                            .Markup = 0


                            .MasterCode2 = udtSource.GridInfoConsumed(Icount).ItemCode
                            .MasterCode1 = udtSource.GridInfoConsumed(Icount).udtVchItemMCBinRef(binCounter).MCCode

                            If RS2a.Fields("Status").Value = 1 Then
                                .Method = "New Batch"
                            ElseIf RS2a.Fields("Status").Value = 2 Then
                                .Method = "Adj. Batch"
                            ElseIf RS2a.Fields("Status").Value = 3 Then
                                .Method = "Append Batch"
                            End If
                            .MfgDated = RS2a.Fields("Mfgdate").Value
                            .MRP = RS2a.Fields("Balance3").Value
                            .SalePrice1 = RS2a.Fields("Balance2").Value
                            .Narration = RS2a.Fields("Narration").Value

                            .Srno = RS2a.Fields("SrNo").Value
                            .SupplierName = 0
                            .V1 = .GrdAmount
                            .V2 = .SalePrice1
                            .V3 = .GrdAmount
                            .V4 = .GrdAmount
                            .V5 = .GrdAmount

                        End With
                        CountStk = CountStk + 1
                        RS2a.MoveNext()
                    Loop

                End If
                Icount = Icount + 1
                RSTran2.MoveNext()
            Loop

            ' NullEntry was already cleared inside the loop for each consumed line, so this line
            ' gives the same result.
            If Icount > 0 Then NullEntry = False

            If RSTran2.State = ObjectStateEnum.adStateOpen Then RSTran2.Close()
            ' The recordset is reused for bill sundries: all RecType 3 rows, with no SrNo limit,
            ' in SrNo order.
            RSTran2.Open("Select * From Tran2 " & _
                              " Where RecType In (3) and VchCode=" & RS.Fields("VchCode").Value.ToString & " Order by Srno", BusyConn, _
                              CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)

            Icount = 0

            Do While Not RSTran2.EOF
                ' Sundry rows are renumbered from 1. Their Value3 amount becomes Amount, V1 and
                ' the multi-currency amount.
                udtSource.GridBSInfo(Icount).SrNo = Icount + 1
                udtSource.GridBSInfo(Icount).BSundryName = BusyMasterCode2Name(RSTran2.Fields("MasterCode1").Value.ToString)
                udtSource.GridBSInfo(Icount).BSCode = C_MS.MasterName2Code(udtSource.GridBSInfo(Icount).BSundryName, BusyMasterTypeEnum.BillSundry, 0)
                udtSource.GridBSInfo(Icount).Amount = RSTran2.Fields("Value3").Value.ToString
                udtSource.GridBSInfo(Icount).V1 = udtSource.GridBSInfo(Icount).Amount
                udtSource.GridBSInfo(Icount).V2 = 0

                udtSource.GridBSInfo(Icount).BS_MultiCurrency = udtSource.GridBSInfo(Icount).Amount
                udtSource.GridBSInfo(Icount).BS_CurrCode = udtSource.CurrencyCode
                udtSource.GridBSInfo(Icount).BS_CurrRate = udtSource.CurrencyRate
                ' The missing-sundry check runs only after the row's fields are filled. On a 0
                ' code the whole voucher stops at ExitLine.
                If udtSource.GridBSInfo(Icount).BSCode = 0 Then
                    ErrStr = "Bill Sundry Master Not Found At SrNo " & Icount + 1 & " (Name : " & BusyMasterCode2Name(RSTran2.Fields("MasterCode1").Value.ToString) & ")"
                    GoTo ExitLine
                End If


                Dim UdtBSundry As DEN21.ExternalVoucherUDT.udtMasterBillSundry

                ' The sundry master supplies the posting flags and accounts used by the account
                ' choice below, as well as its Type and BSFedAs.
                UdtBSundry = C_Addon.LoadBSundryMaster(udtSource.GridBSInfo(Icount).BSCode)

                Dim AccountCode As Long = 0
                Dim AccountPartyCode As Long = 0

                ' For types 9, 11, 12 and 3, the sale account is used when the amount is not
                ' adjusted and a specific account is set. For types 2, 8 and 6 with a specific
                ' purchase account, the purchase account is used unless the amount is adjusted. In
                ' every other case the code stays 0. For example, type 8 with PurSpcAccHere true
                ' and PurAdjustInAmt false posts to PurAccHeadPost.
                If VchType = 9 Or VchType = 11 Or VchType = 12 Or VchType = 3 Then
                    If UdtBSundry.SaleAdjustInAmt = False And UdtBSundry.SaleSpcAccHere = True Then
                        AccountCode = UdtBSundry.SaleAccHeadPost
                    ElseIf UdtBSundry.SaleAdjustInAmt = True Then
                        AccountCode = 0
                    End If
                ElseIf (VchType = 2 Or VchType = 8 Or VchType = 6) And UdtBSundry.PurSpcAccHere = True Then
                    If UdtBSundry.PurAdjustInAmt = False Then
                        AccountCode = UdtBSundry.PurAccHeadPost
                    ElseIf UdtBSundry.PurAdjustInAmt = True Then
                        AccountCode = 0
                    End If
                End If

                ' The party account follows the same pattern, but the purchase branch covers types
                ' 2, 27, 8 and 10 and also requires PurSpcPartyHere. Any other type leaves it at
                ' 0.
                If VchType = 9 Or VchType = 11 Or VchType = 12 Or VchType = 3 Then
                    If UdtBSundry.SaleAdjustPartyAmt = False And UdtBSundry.SaleSpcPartyHere = True Then
                        AccountPartyCode = UdtBSundry.SalePartyHeadPost
                    ElseIf UdtBSundry.SaleAdjustPartyAmt = True Then
                        AccountPartyCode = 0
                    End If
                ElseIf (VchType = 2 Or VchType = 27 Or VchType = 8 Or VchType = 10) Then
                    If UdtBSundry.PurAdjustPartyAmt = False And UdtBSundry.PurSpcPartyHere = True Then
                        AccountPartyCode = UdtBSundry.PurPartyHeadPost
                    ElseIf UdtBSundry.PurAdjustPartyAmt = True Then
                        AccountPartyCode = 0
                    End If
                End If

                ' Value2 and Value1 of the sundry row become Calculate and Percentage, alongside
                ' the master's type and fed-as setting.
                udtSource.GridBSInfo(Icount).Calculate = RSTran2.Fields("Value2").Value.ToString
                udtSource.GridBSInfo(Icount).Percentage = RSTran2.Fields("Value1").Value.ToString
                udtSource.GridBSInfo(Icount).BSType = UdtBSundry.Type
                udtSource.GridBSInfo(Icount).BSPerRs = UdtBSundry.BSFedAs

                udtSource.GridBSInfo(Icount).AccountPost = AccountCode
                udtSource.GridBSInfo(Icount).AccountPartyPost = AccountPartyCode
                udtSource.GridBSInfo(Icount).BS_NonAffectiveNature = TranModule.EnumBSNonAffectiveNature.Normal

                Icount = Icount + 1
                RSTran2.MoveNext()
            Loop


            ' Progress(Of Integer) runs DisplayProgress on the synchronization context captured
            ' when it is created, so the progress bar is updated on that context.
            Dim bProgress As New Progress(Of Integer)(AddressOf DisplayProgress)

            Dim ReturnVoucher As Boolean = False
            Dim bcompyear As Date = CompInfo.BooksFrom
            ' The header's VchCode is passed in: 0 for a new voucher, or the stored code in
            ' overwrite mode. The books-from date is passed both as bcompyear and in a later
            ' argument.
            NewVchCode = newInvVchr.SaveInvVoucher(udtSource, VchType, bProgress, udtSource.VchCode, "", bcompyear, ReturnVoucher, False, CompInfo.BooksFrom, True)
            If NullEntry = False Then
                ' Regeneration runs only for a voucher with at least one item line, and only while
                ' CheckReGen is unchecked.
                If CheckReGen.Checked = False Then C_Addon.AfterSaveRegenerate(NewVchCode, VchType, udtSource)
            End If

            ' Once the save has returned without an exception, the source Tran1 row gets its Stamp
            ' column copied into D1, keyed by the source VchCode.
            BusyConn.Execute("Update Tran1 " & _
                             " Set D1=Stamp Where VchCode=" & RS.Fields("VchCode").Value.ToString)
            ' On success, the message goes to both the voucher log and the error-log file, the
            ' latter keyed by the source number and date.
            SaveLog(P_VchName, udtSource.VchDate, udtSource.Vchno, "Voucher Save Successfully !")
            SaveErrorToErrorLogFile(CurrentRunningPosition, Trim(RS.Fields("VchNo").Value), Trim(RS.Fields("Date").Value), "Voucher Save Successfully !", "")
        Catch ex As Exception

            ' Any exception, including conversion errors and grid overflow, is logged to both
            ' files. After this the method ends without saving the voucher.
            SaveErrorToErrorLogFile(CurrentRunningPosition, Trim(RS.Fields("VchNo").Value), Trim(RS.Fields("Date").Value), GetErrorDetails(ex), "")

            SaveLog(P_VchName, udtSource.VchDate, udtSource.Vchno, ex.ToString)

        End Try
        ' This keeps the success and Catch paths out of the ExitLine block below.
        Exit Sub
ExitLine:
        ' Reached only by GoTo, after a master lookup returned 0. Steps taken before that point,
        ' such as CreateMasterAuto calls, have already run, but SaveInvVoucher has not.
        SaveErrorToErrorLogFile(CurrentRunningPosition, Trim(RS.Fields("VchNo").Value), Trim(RS.Fields("Date").Value), ErrStr, "")
        SaveLog(P_VchName, udtSource.VchDate, udtSource.Vchno, ErrStr)

    End Sub

#End Region

    ''' <summary>
    ''' 3 lets the stock journal and production imports create a missing material centre or bill
    ''' of material in the target, as the other voucher imports create their masters.
    ''' </summary>
    Dim P_ImportType As Integer = 3

    ''' <summary>Shows the save's progress, in percent, in ProgressBar2.</summary>
    Private Sub DisplayProgress(ByVal P_Percent As Integer)
        ' Assigning a value outside the bar's Minimum to Maximum range raises an
        ' ArgumentOutOfRangeException in WinForms.
        ProgressBar2.Value = P_Percent
    End Sub

End Class
