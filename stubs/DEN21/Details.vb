' Stands in for the target program's add-on library (DEN21): detail rows shared by masters (opening
' balances and stock) and vouchers. Plain data, filled by the program.

''' <summary>A bill reference (new or against reference) of an account.</summary>
Public Structure BillRefDetails
    Public SrNo As Integer
    Public AccountRow As Integer
    Public MasterCode As Long
    Public Method As String
    Public RefNo As String
    Public RefCode As Long
    Public RefGrp As Long
    Public Dated As Date
    Public RomanDated As Date
    Public DueDate As Date
    Public Amount As Double
    Public DebitAmt As Double
    Public CreditAmt As Double
    Public DC_Nature As Integer
    Public OrgnalBillAmt As Double
    Public DefaultAmtRS As Double
    Public DefCurrencyAmt As Double
    Public CurrencyCode As Long
    Public CurrencyRate As Double
    Public MultiCur As Long
    Public MiltiCurrAmt As Double
    Public MultiCurrSrno As Integer
    Public Narration As String
    Public NepaliDate As String
    Public NepaliFY As String
    Public SaleMan1 As Long
    Public SaleMan2 As Long
    Public SaleMan3 As Long
    Public SaleManEnable1 As Boolean
    Public SaleManEnable2 As Boolean
    Public SaleManEnable3 As Boolean
End Structure

''' <summary>A batch of an item in a material centre.</summary>
Public Structure ItemBatchDetails
    Public Vchcode As Long
    Public Vchtype As Integer
    Public VchNo As String
    Public ItemSrno As Integer
    Public Srno As Integer
    Public Method As String
    Public BatchNo As String
    Public AutoNumber As Integer
    Public BinCode As Long
    Public MasterCode1 As Long
    Public MasterCode2 As Long
    Public Dated As Date
    Public MfgDated As Date
    Public ExpDated As Date
    Public MainQty As Double
    Public AltQty As Double
    Public SubQty As Double
    Public MainPrice As Double
    Public AltPrice As Double
    Public SubPrice As Double
    Public ListPrice As Double
    Public SalePrice1 As Double
    Public MRP As Double
    Public Discount As Double
    Public Markup As Double
    Public GrdAmount As Double
    Public GrdPrice As Double
    Public ManufactureName As Long
    Public SupplierName As Long
    Public DrugLic1 As String
    Public DrugLic2 As String
    Public Narration As String
    Public V1 As Double
    Public V2 As Double
    Public V3 As Double
    Public V4 As Double
    Public V5 As Double
End Structure

''' <summary>A serial number of an item.</summary>
Public Structure ItemSRNoDetails
    Public VchCode As Long
    Public VchType As Integer
    Public VchNo As String
    Public VchItemSN As Integer
    Public GridSN As Integer
    Public AutoSrNo As Integer
    Public ItemCode As Long
    Public MCCode As Long
    Public BINCode As Long
    Public Dated As Date
    Public SerialNum As String
    Public MainUnit As Double
    Public AltUnit As Double
    Public SubUnit As Double
    Public MainPrice As Double
    Public AltPrice As Double
    Public SubPrice As Double
    Public MRP As Double
    Public MainAmount As Double
    Public MainAfterDiscount As Double
    Public v1 As Double
    Public v5 As Double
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
End Structure

''' <summary>A parameter (barcode, lot) row of an item.</summary>
Public Structure ItemParameterDetails
    Public Vchcode As Long
    Public Vchtype As Integer
    Public VchNo As String
    Public VchDate As Date
    Public Rectype As Integer
    Public ItemSrno As Integer
    Public Srno As Integer
    Public ItemCode As Long
    Public MasterCode1 As Long
    Public MasterCode2 As Long
    Public BinCode As Long
    Public TargetMcCode As Long
    Public TargetBinCode As Long
    Public Dated As Date
    Public ManuFacDate As Date
    Public ExpiryDate As Date
    Public BatchNo As String
    Public LotNo As String
    Public BCN As String
    Public AutoBCN As Integer
    Public TrackingID As String
    Public TrackingNo As String
    Public HSNCode As String
    Public Para1 As String
    Public Para2 As String
    Public Para3 As String
    Public Para4 As String
    Public Para5 As String
    Public MainQty As Double
    Public AltQty As Double
    Public SubQty As Double
    Public MainPrice As Double
    Public AltPrice As Double
    Public SubPrice As Double
    Public ListPrice As Double
    Public SalePrice1 As Double
    Public SalePrice2 As Double
    Public SalePrice3 As Double
    Public MRP As Double
    Public Discount As Double
    Public Markup As Double
    Public Amount As Double
    Public SupplierName As Long
    Public Narration As String
    Public V1 As Double
    Public V3 As Double
    Public V4 As Double
    Public V5 As Double
End Structure

''' <summary>An MRP-wise stock row of an item.</summary>
Public Structure ItemMRPWiseDetails
    Public Vchcode As Long
    Public VchNo As String
    Public ItemSrno As Integer
    Public Srno As Integer
    Public ItemCode As Long
    Public MasterCode1 As Long
    Public BinCode As Long
    Public MainQty As Double
    Public MRP As Double
    Public SalePrice1 As Double
    Public SalePrice2 As Double
    Public SalePrice3 As Double
    Public Amount As Double
    Public V1 As Double
    Public V3 As Double
    Public V5 As Double
End Structure
