' Stands in for the target program's add-on library (DEN21): the master structures the program fills
' and hands to MasterConfig's Set...Master methods. Plain data; the methods are in MasterConfig.vb.

Partial Public Class MasterConfig

    ''' <summary>One setting whose value in the target differs from the one listed in the XML file.</summary>
    Public Structure udtMismatchConfig
        Public SettingName As String
        Public ExpectedValue As String
        Public TargetValue As String
    End Structure

    Public Structure udtMasterAccGrp
        Public MasterCode As Long
        Public Name As String
        Public AliasName As String
        Public PrimaryGrp As Boolean
        Public UnderGrp As Long
    End Structure

    Public Structure udtMasterGeneral
        Public MasterCode As Long
        Public MasterType As Integer
        Public Name As String
        Public PrintName As String
        Public AliasName As String
    End Structure

    Public Structure udtMasterUnit
        Public MasterCode As Long
        Public Name As String
        Public PrintName As String
        Public AliasName As String
        Public GSTEReturn As String
        Public EWayBill As String
        Public EInvoice As String
    End Structure

    Public Structure udtMasterAcc
        Public MasterCode As Long
        Public Name As String
        Public AliasName As String
        Public PrintName As String
        Public UnderGrp As Long
        Public External As Boolean
        Public BillByBill As Boolean
        Public CreditDaySale As Integer
        Public CreditDayPur As Integer
        Public MultiCurrency As Boolean
        Public EnableBudget As Boolean
        Public SpcDefSaleType As Boolean
        Public SpcDefPurType As Boolean
        Public FreezeSaleType As Boolean
        Public FreezePurType As Boolean
        Public DefaultSaleType As Long
        Public DefaultPurcType As Long
        Public MaxCrLmt As Double
        Public MaintainCr As Boolean
        Public DateofBirth As String
        Public DateOfAnniversary As String
        Public PurchaseDate As String
        Public SpcSalesman As Boolean
        Public udtSalemanDetails As SalemanDetails
        Public Bundle_SalePrice As Integer
        Public TypeDealer As Integer
        Public TaxType As Integer
        Public OpnBal As Double
        Public OpnBalDRCR As Integer
        Public PrvBal As Double
        Public PrvBalDRCR As Integer
        Public OpnInfoMultiCurr() As AccOpeningDetails
        Public DrugLic1 As String
        Public DrugLic2 As String
        Public Add1 As String
        Public Add2 As String
        Public Add3 As String
        Public Add4 As String
        Public AddAlt1 As String
        Public AddAlt2 As String
        Public AddAlt3 As String
        Public AddAlt4 As String
        Public CountryName As Long
        Public StateName As Long
        Public City As Long
        Public CountryNameAlt As Long
        Public StateNameAlt As Long
        Public CityAlt As Long
        Public PinCode As String
        Public Fax As String
        Public TelNo As String
        Public TelNoAlt As String
        Public MobileNo As String
        Public MobileNoAlt As String
        Public EMAil As String
        Public EMAilAlt As String
        Public SkypeAlt As String
        Public ContactPerson As String
        Public ContactPersonAlt As String
        Public LSTNo As String
        Public CSTNo As String
        Public IECode As String
        Public ITPan As String
        Public Ward As String
        Public Distance As String
        Public GSTIN As String
        Public Transport As String
        Public Station As String
        Public BankAccNo As String
        Public BankName As Long
        Public IFSCCode As String
        Public AadhaarNo As String
        Public ChequeName As String
        Public OptFld1 As String
        Public OptFld2 As String
        Public OptFld3 As String
        Public OptFld4 As String
        Public OptFld5 As String
        Public OptFld6 As String
        Public OptFld7 As String
        Public OptFld8 As String
        Public OptFld9 As String
        Public OptFld10 As String
    End Structure

    Public Structure SalemanDetails
        Public SalesmanName1 As Long
        Public SpecifySalesman1 As Boolean
        Public Mode1 As Integer
        Public Commission1 As Double
        Public SalesManAppliedOn1 As Integer
    End Structure

    ''' <summary>An account's opening balance in one currency, with its bill references.</summary>
    Public Structure AccOpeningDetails
        Public SrNo As Integer
        Public MasterCode As Long
        Public Currency As Long
        Public OpBalCurr As Double
        Public OpBalRs As Double
        Public DC As Integer
        Public AccRef() As BillRefDetails
    End Structure

    Public Structure udtMasterItemGrp
        Public MasterCode As Long
        Public Name As String
        Public AliasName As String
        Public PrimaryGrp As Boolean
        Public UnderGrp As Long
        Public HSNCode As String
        Public SpcHSNCode As Boolean
        Public TaxCate As Long
        Public SpcTaxCate As Boolean
        Public RoundOffNear As Double
        Public EnableBCN As Boolean
    End Structure

    Public Structure udtMasterItem
        Public MasterCode As Long
        Public Name As String
        Public PrintName As String
        Public AliasName As String
        Public External As Boolean
        Public UnderGrp As Long
        Public MainUnit As Long
        Public AltUnit As Long
        Public SubUnit As Long
        Public AltConFact As Double
        Public AltConType As Integer
        Public SubConFact As Double
        Public subConType As Integer
        Public TaxCategory As Long
        Public HSNCodeGST As String
        Public ItmDesc1 As String
        Public ItmDesc2 As String
        Public ItmDesc3 As String
        Public ItmDesc4 As String
        Public OptFld1 As String
        Public OptFld2 As String
        Public OptFld3 As String
        Public OptFld4 As String
        Public OptFld5 As String
        Public OptFld6 As String
        Public OptFld7 As String
        Public OptFld8 As String
        Public OptFld9 As String
        Public OptFld10 As String
        Public VenderName As Long
        Public SpcDefVenderYesNo As Boolean
        Public SalesAccName As Long
        Public SpcSalesAccYesNo As Boolean
        Public SpcSalesAcc As Boolean
        Public PurAccName As Long
        Public SpcPurcAccYesNo As Boolean
        Public SpcPurcAcc As Boolean
        Public MainOpnBal As Double
        Public AltOpnBal As Double
        Public SubOpnBal As Double
        Public MainOpnStkValue As Double
        Public MainMRPPrice As Double
        Public MainSalePrice As Double
        Public MainPurPrice As Double
        Public MainSelfPrice As Double
        Public MainMinPrice As Double
        Public AltMRPPrice As Double
        Public AltSalePrice As Double
        Public AltPurPrice As Double
        Public AltMinPrice As Double
        Public SaleDisount As Double
        Public PurDiscount As Double
        Public SaleCompDis As String
        Public PurCompDis As String
        Public SaleCompMarkup As String
        Public PurCompMarkup As String
        Public SaleSpcDiscount As Long
        Public PurSpcDiscount As Long
        Public SaleSpcMarkup As Long
        Public PurSpcMarkup As Long
        Public TaxInclusiveSale As Boolean
        Public TaxInclusivePur As Boolean
        Public SpcSalesMarkStru As Boolean
        Public SpcPurMarkStru As Boolean
        Public SpcSalesDisStru As Boolean
        Public SpcPurDisStru As Boolean
        Public SalePriceAppON As Integer
        Public PurPriceAppON As Integer
        Public MaintainStk As Boolean
        Public BatchWise As Boolean
        Public SerialNoWise As Boolean
        Public ParameterDet As Boolean
        Public MRPWise As Boolean
        Public MultiPriceSale As Boolean
        Public MultiPricePur As Boolean
        Public SetCritical As Boolean
        Public udtMasterItemCriticalInfo() As ItemCriticalInfo
        Public udtMasterItemMultiPriceList() As ItemPriceListDetails
        Public OpnItm() As ItemOpeningDetails
    End Structure

    ''' <summary>Minimum, maximum and reorder levels of an item in one material centre.</summary>
    Public Structure ItemCriticalInfo
        Public SrNo As Integer
        Public MCCode As Long
        Public MinQty As Double
        Public MaxQty As Double
        Public ReOrdQty As Double
        Public MinDays As Integer
        Public MaxDays As Integer
        Public ReOrdDays As Integer
    End Structure

    Public Structure ItemPriceListDetails
        Public MasterCode As Long
        Public GrdID As Integer
        Public PriceListCode As String
        Public SalePurType As Integer
        Public AppDate As Date
        Public Price As Double
        Public MRP As Double
        Public CompDis As Double
        Public CompMark As String
        Public Notional As String
    End Structure

    ''' <summary>An item's opening stock in one material centre.</summary>
    Public Structure ItemOpeningDetails
        Public SrNo As Integer
        Public MC As Long
        Public MainQty As Double
        Public AltQty As Double
        Public SubQty As Double
        Public Amt As Double
        Public udtItemBinRef() As ItemBinDetails
    End Structure

    ''' <summary>An item's opening stock in one bin of a material centre.</summary>
    Public Structure ItemBinDetails
        Public SrNo As Integer
        Public MCSrNo As Integer
        Public MCCode As Long
        Public Bin As Long
        Public MainQty As Double
        Public AltQty As Double
        Public SubQty As Double
        Public Amount As Double
        Public NetAmt As Double
        Public udtItemBatchRef() As ItemBatchDetails
        Public udtItemSRNoRef() As ItemSRNoDetails
        Public udtItmParameterRef() As ItemParameterDetails
        Public udtItmMRPWiseRef() As ItemMRPWiseDetails
    End Structure

    Public Structure udtMasterBillSundry
        Public MasterCode As Long
        Public Name As String
        Public PrintName As String
        Public AliasName As String
        Public Type As Integer
        Public Nature As Integer
        Public BSFedAs As Integer
        Public BSPercentAppliedOn As Integer
        Public BSCalculatedOn As Integer
        Public BSCalAccount As Long
        Public DefaultValue As Double
        Public SubTotalHeading As String
        Public ConsolidateBSAmt As Boolean
        Public PrvBSNo As Integer
        Public RoundOffBS As Boolean
        Public RoundOffBSLimit As Integer
        Public RoundOffNearTo As Integer
        Public SaleAffectAccounting As Boolean
        Public SaleSpcAccHere As Boolean
        Public SaleAdjustInAmt As Boolean
        Public SaleSpcPartyHere As Boolean
        Public SaleAdjustPartyAmt As Boolean
        Public SaleAccHeadPost As Long
        Public SalePartyHeadPost As Long
        Public PurAffectAccounting As Boolean
        Public PurSpcAccHere As Boolean
        Public PurAdjustInAmt As Boolean
        Public PurSpcPartyHere As Boolean
        Public PurAdjustPartyAmt As Boolean
        Public PurAccHeadPost As Long
        Public PurPartyHeadPost As Long
        Public AffectGoodsInSale As Boolean
        Public AffectGoodsInPurchase As Boolean
        Public AffectGoodsInMatIssue As Boolean
        Public AffectGoodsInMatReceipt As Boolean
        Public AffectGoodsInStkTransfer As Boolean
    End Structure

    Public Structure udtMasterTaxCategory
        Public MasterCode As Long
        Public Name As String
        Public Type As Integer
        Public TaxCGST As Double
        Public TaxSGST As Double
        Public TaxIGST As Double
        Public SpecifyCessRate As Double
        Public SpecifyACessRate As Double
        Public EnableCess As Boolean
        Public EnableACess As Boolean
        Public TaxMRPName As String
        Public TaxOnMRP As Boolean
        Public CalTaxOn As Double
        Public TaxChange As Boolean
        Public BasisAmt As Double
        Public BasisIGST As Double
        Public BasisCGST As Double
        Public BasisSGST As Double
        Public BasisCondition As Integer
        Public BasisAppOn As Integer
        Public EnableGrid As Boolean
        Public Info() As TaxCategoryInfo
    End Structure

    ''' <summary>Tax rates of a tax category from a date on.</summary>
    Public Structure TaxCategoryInfo
        Public SrNo As Integer
        Public WEF As Date
        Public IGSTPer As Double
        Public CGSTPer As Double
        Public SGSTPer As Double
        Public CessPer As Double
        Public ACessPer As Double
        Public PriceBaseTaxBasis As Integer
        Public TaxType As Integer
    End Structure

    Public Structure udtMasterMCGrp
        Public MasterCode As Long
        Public Name As String
        Public AliasName As String
        Public PrimaryGrp As Boolean
        Public UnderGrp As Long
    End Structure

    Public Structure udtMasterMC
        Public MasterCode As Long
        Public Name As String
        Public AliasName As String
        Public PrintName As String
        Public Group As Long
        Public StockAccount As Long
        Public ReflectBSheet As Boolean
        Public Add1 As String
        Public Add2 As String
        Public Add3 As String
        Public Add4 As String
        Public Pincode As String
    End Structure

    Public Structure udtMasterSalesMan
        Public MasterCode As Long
        Public Name As String
        Public AliasName As String
        Public PrintName As String
        Public SalesManType As Long
        Public SalesManCreditAcc As Long
        Public SalesManDebitSaleAmt As Long
        Public SalesManDebitPurAmt As Long
        Public Commision As Double
        Public CommMode As Integer
        Public SalesManAppliedOn As Integer
        Public CommDetails As Boolean
        Public CommFrz As Boolean
        Public Add1 As String
        Public Add2 As String
        Public Add3 As String
        Public Add4 As String
        Public Email As String
        Public MobNo As String
        Public Telno As String
    End Structure

    ''' <summary>A sale type (master type 13) or purchase type (14).</summary>
    Public Structure udtMasterSalePurchaseType
        Public MasterCode As Long
        Public Name As String
        Public Region As Integer
        Public TaxType As Integer
        Public TypeTrans As Integer
        Public AccInfo As Integer
        Public CGST As Double
        Public SGST As Double
        Public IGST As Double
        Public Cess As Double
        Public AdCess As Double
        Public CalTaxOn As Double
        Public TaxInclu As Boolean
        Public CalMRP As Boolean
        Public AdjTaxInSale As Boolean
        Public GoodsAcc As Long
        Public TaxAccCGST As Long
        Public TaxAccSGST As Long
        Public TaxAccIGST As Long
        Public TaxAccCess As Long
        Public TaxAccAddcess As Long
        Public PortalName As Long
        Public SaleECom As Boolean
        Public InvHeading As String
        Public InvDescription As String
    End Structure

    Public Structure udtMasterBOM
        Public MasterCode As Long
        Public Name As String
        Public AliasName As String
        Public ItemProduce As Long
        Public Unit As Long
        Public Qty As Double
        Public DefaultMCGenerate As Long
        Public DefaultMCConsume As Long
        Public EnableMCGenerate As Boolean
        Public EnableMCConsume As Boolean
        Public EnableParameter As Boolean
        Public MarkupStructure As Long
        Public CompoundMarkup As String
        Public ProcessMaster As Long
        Public BOMParam1 As String
        Public BOMParam2 As String
        Public BOMParam3 As String
        Public BOMParam4 As String
        Public BOMParam5 As String
        Public udtMasterBOMRawConsumedDetails() As BOMItemDetails
        Public udtMasterBOMByProductDetails() As BOMItemDetails
        Public udtMasterBOMBillSundryDetails() As Object
    End Structure

    ''' <summary>An item a bill of material consumes (Type 1) or yields as a by-product (Type 2).</summary>
    Public Structure BOMItemDetails
        Public SrNo As Integer
        Public Type As Integer
        Public MasterCode As Long
        Public Qty As Double
        Public Unit As Long
        Public YesNo As Boolean
        Public SubBom As Long
        Public BomType As Integer
        Public ParamYesNo As Integer
        Public Param1 As String
        Public Param2 As String
        Public Param3 As String
        Public Param4 As String
        Public Param5 As String
        Public WastageQty As Double
        Public WastageUnit As Long
    End Structure

End Class
