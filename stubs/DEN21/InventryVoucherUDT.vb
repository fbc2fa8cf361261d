' Stands in for the target program's add-on library (DEN21): saving an inventory voucher (sale,
' purchase, stock journal, production and the like) into the target company.

Public Class InventryVoucherUDT

    ''' <summary>An inventory voucher: its header, item grids and bill sundries.</summary>
    Public Structure TranSaleVchHeaderDetails
        Public VchCode As Long
        Public VchType As Integer
        Public VchDate As Date
        Public VchDualDate As Date
        Public Vchno As String
        Public AutoVchNo As Long
        Public ExternalVchId As String
        Public SeriesCode As Long
        Public Rectype As Integer
        Public RectypeAdjustID As Integer
        Public MatIssRecType As Integer
        Public SalePurType As Integer
        Public Party As Long
        Public PartyName As String
        Public MatCent As Long
        Public MatCentName As String
        Public VchWiseMC As Boolean
        Public BOMCode As Long
        Public BOMQty As Double
        Public BomUnitCode As Long
        Public JobCardProcess As Long
        Public JobworkID As String
        Public JobworkDate As Date
        Public VchNetAmt As Double
        Public Currency As Long
        Public CurrencyCode As Long
        Public CurrencyRate As Double
        Public CurrencyFact As Double
        Public CurrencySymbol As Integer
        Public UserName As String
        Public ApprovedBy As String
        Public AuditBy As String
        Public CreationDate As Date
        Public CreationTime As Date
        Public PrintingDate As Date
        Public PrintingTime As Date
        Public PreparationDate As Date
        Public PreparationTime As Date
        Public NepaliDate As String
        Public NepaliFY As String
        Public Narr1 As String
        Public Narr2 As String
        Public OFld() As String
        Public udtTranport As TransportDetails
        Public GridInfo() As TranInvBodyDetails
        Public GridInfoConsumed() As TranInvBodyDetails
        Public GridInfoWorkOrder() As TranInvBodyDetails
        Public GridBSInfo() As TranBSDetails
        Public GridAccInfo() As Object
        Public udtMasterOpnDetails() As BillRefDetails
    End Structure

    Public Structure TransportDetails
        Public EnableTransport As Boolean
        Public TransportName As String
        Public Vechile As String
        Public GrNo As String
        Public PinNo As String
        Public EWayBillDate As String
    End Structure

    ''' <summary>An item row of a voucher grid.</summary>
    Public Structure TranInvBodyDetails
        Public VchType As Integer
        Public VchDate As Date
        Public VchDualDate As Date
        Public Vchno As String
        Public SrNo As Integer
        Public ItemCode As Long
        Public ItemName As String
        Public PartyCode As Long
        Public MatCentCode As Long
        Public MatCentName As String
        Public MainUnit As Long
        Public AltUnit As Long
        Public SubUnit As Long
        Public ConFAU As Double
        Public ConFSU As Double
        Public ConFTypeAU As Integer
        Public ConFTypeSU As Integer
        Public GrdTag_Unit As Long
        Public GrdTag_UnitName As Long
        Public PerUnitSelection As Long
        Public PerUnitSelectionName As Long
        Public MainQty As Double
        Public AltQty As Double
        Public SubQty As Double
        Public MainQtyPlusFreeQty As Double
        Public AltQtyPlusFreeQty As Double
        Public SubQtyPlusFreeQty As Double
        Public BillMainQty As Double
        Public BillAltQty As Double
        Public BillSubQty As Double
        Public ListPrice As Double
        Public ListPriceMU As Double
        Public ListPriceAU As Double
        Public ListPriceSU As Double
        Public ListPriceAllUnit As Double
        Public RatePerUnit As Double
        Public Price As Double
        Public NetPriceMU As Double
        Public NetPriceAU As Double
        Public NetPriceSU As Double
        Public NetPriceAllUnit As Double
        Public Amount As Double
        Public AmtBeforeTax As Double
        Public AmtBeforTax_MultiCurr As Double
        Public ItemCostPriceBSundryAdjustment As Double
        Public TotalDiscount As Double
        Public NetAmt As Double
        Public NetAmt_MultiCurr As Double
        Public TaxAmt As Double
        Public CGSTPer As Double
        Public SGSTPer As Double
        Public IGSTPer As Double
        Public GSTCGST As Double
        Public GSTSGST As Double
        Public GSTIGST As Double
        Public GSTCGST_AMT As Double
        Public GSTSGST_AMT As Double
        Public GSTIGST_AMT As Double
        Public CGSTAmt As Double
        Public SGSTAmt As Double
        Public IGSTAmt As Double
        Public CGSTAmt_MultiCurr As Double
        Public SGSTAmt_MultiCurr As Double
        Public IGSTAmt_MultiCurr As Double
        Public CurrencyCode As Long
        Public CurrencyRate As Double
        Public Desc1 As String
        Public Desc2 As String
        Public Desc3 As String
        Public Desc4 As String
        Public Desc5 As String
        Public Desc6 As String
        Public Desc7 As String
        Public Desc8 As String
        Public Desc9 As String
        Public Desc10 As String
        Public udtVchItemMCBinRef() As udtVchItemMCBin
        Public udtVchItemRef() As ItemRefDetails
    End Structure

    ''' <summary>An order or challan an item row is made against.</summary>
    Public Structure ItemRefDetails
        Public SrNo As Integer
        Public RefCode As Long
        Public RefNo As String
        Public RecType As Integer
        Public AdjRecType As Integer
        Public MainQty As Double
        Public AltQty As Double
    End Structure

    ''' <summary>The part of an item row in one material centre and bin, with its detail rows.</summary>
    Public Structure udtVchItemMCBin
        Public SrNo As Integer
        Public GridSrNo As Integer
        Public MCCode As Long
        Public Bin As Long
        Public TargetBin As Long
        Public MainQty As Double
        Public AltQty As Double
        Public SubQty As Double
        Public Amount As Double
        Public Discount As Double
        Public NetAmt As Double
        Public udtItemBatchRef() As ItemBatchDetails
        Public udtItemSRNoRef() As ItemSRNoDetails
        Public udtItmParameterRef() As ItemParameterDetails
        Public udtItmJobIdRef() As ItemJobIdDetails
    End Structure

    ''' <summary>A job-work row of an item (method 1 issues a job, method 2 settles against one).</summary>
    Public Structure ItemJobIdDetails
        Public Vchcode As Long
        Public Vchtype As Integer
        Public VchNo As String
        Public Rectype As Integer
        Public SrNo As Integer
        Public ItemSrNo As Integer
        Public Method As Integer
        Public JobID As String
        Public OpnJobID As String
        Public TrackingID As String
        Public Refcode As Long
        Public MasterCode As Long
        Public MasterCode1 As Long
        Public MasterCode2 As Long
        Public MasterCode3 As Long
        Public DueDate As Date
        Public ProcessID As Long
        Public TagQty As Double
        Public TagUnit As Long
        Public MainQty As Double
        Public AltQty As Double
        Public SubQty As Double
        Public MainUnit As Long
        Public AltUnit As Long
        Public SubUnit As Long
        Public ConFAU As Double
        Public ConFSU As Double
        Public ConFTypeAU As Integer
        Public ConFTypeSU As Integer
        Public ListPriceMU As Double
        Public ListPriceAU As Double
        Public ListPriceSU As Double
        Public TotalAmt As Double
        Public WastagePer As Double
        Public WastageQty As Double
        Public WastageAmt As Double
        Public Remarks As String
        Public EnablePara As Boolean
        Public Par1 As String
        Public Par2 As String
        Public Par3 As String
        Public Par4 As String
        Public Par5 As String
    End Structure

    ''' <summary>A bill sundry row of a voucher.</summary>
    Public Structure TranBSDetails
        Public SrNo As Integer
        Public BSCode As Long
        Public BSundryName As String
        Public BSType As Integer
        Public BSPerRs As Integer
        Public Percentage As Double
        Public Calculate As Double
        Public Amount As Double
        Public V1 As Double
        Public V2 As Double
        Public AccountPost As Long
        Public AccountPartyPost As Long
        Public BS_NonAffectiveNature As Integer
        Public BS_MultiCurrency As Double
        Public BS_CurrCode As Long
        Public BS_CurrRate As Double
    End Structure

    ''' <summary>
    ''' Saves the voucher under VchCode (a new code when 0): its header into Tran1 and its lines
    ''' into Tran2, replacing the lines saved before under that code. Item rows (GridInfo and
    ''' GridInfoConsumed) go in as RecType 2, bill sundries (GridBSInfo) as RecType 3; unused grid
    ''' slots (no item or bill sundry code) are left out. Progress gets the percentage of lines
    ''' saved. Raises on failure. Gives the voucher's VchCode. The other arguments are not needed.
    ''' </summary>
    Public Function SaveInvVoucher(ByVal Vch As TranSaleVchHeaderDetails, ByVal VchType As Integer, ByVal Progress As IProgress(Of Integer), ByVal VchCode As Long, ByVal NotNeeded1 As String, ByVal BooksFrom As Date, ByVal ReturnVoucher As Boolean, ByVal NotNeeded2 As Boolean, ByVal FYBegin As Date, ByVal NotNeeded3 As Boolean) As Long
        Dim Lines As New List(Of Vouchers.Line)
        AddItems(Lines, Vch.GridInfo)
        AddItems(Lines, Vch.GridInfoConsumed)
        If Vch.GridBSInfo IsNot Nothing Then
            For Each Row As TranBSDetails In Vch.GridBSInfo
                If Row.BSCode = 0 Then Continue For
                Lines.Add(New Vouchers.Line With {.SrNo = Row.SrNo, .RecType = 3, .MasterCode1 = Row.BSCode, .Value1 = Row.Percentage, .Value2 = Row.Calculate, .Value3 = Row.Amount})
            Next
        End If
        Return Vouchers.Save(VchCode, VchType, Vch.VchDate, Vch.Vchno, Vch.AutoVchNo, Vch.ExternalVchId, Vch.SeriesCode, Vch.Party, Vch.MatCent, Vch.VchNetAmt, Lines, Progress)
    End Function

    Private Shared Sub AddItems(ByVal Lines As List(Of Vouchers.Line), ByVal Grid() As TranInvBodyDetails)
        If Grid Is Nothing Then Exit Sub
        For Each Row As TranInvBodyDetails In Grid
            If Row.ItemCode = 0 Then Continue For
            Lines.Add(New Vouchers.Line With {.SrNo = Row.SrNo, .RecType = 2, .MasterCode1 = Row.ItemCode, .MasterCode2 = Row.MatCentCode, .Value1 = Row.MainQty, .Value2 = Row.AltQty, .Value3 = Row.Amount, .Price = Row.Price, .Unit = Row.GrdTag_UnitName})
        Next
    End Sub

End Class
