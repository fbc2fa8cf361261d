' Stands in for the target program's add-on library (DEN21): what the voucher import needs after
' building and saving a voucher: a bill sundry's posting settings and the saved voucher's total.

Public Class ExternalVoucherUDT

    ''' <summary>The posting settings of a bill sundry master.</summary>
    Public Structure udtMasterBillSundry
        Public Type As Integer
        Public BSFedAs As Integer
        Public SaleAccHeadPost As Long
        Public SalePartyHeadPost As Long
        Public SaleSpcAccHere As Boolean
        Public SaleSpcPartyHere As Boolean
        Public SaleAdjustInAmt As Boolean
        Public SaleAdjustPartyAmt As Boolean
        Public PurAccHeadPost As Long
        Public PurPartyHeadPost As Long
        Public PurSpcAccHere As Boolean
        Public PurSpcPartyHere As Boolean
        Public PurAdjustInAmt As Boolean
        Public PurAdjustPartyAmt As Boolean
    End Structure

    ''' <summary>The bill sundry master saved under BSCode; all empty when there is none.</summary>
    Public Function LoadBSundryMaster(ByVal BSCode As Long) As udtMasterBillSundry
        Dim M As MasterConfig.udtMasterBillSundry = MasterConfig.LoadBSundryMaster(BSCode)
        Dim B As udtMasterBillSundry
        B.Type = M.Type
        B.BSFedAs = M.BSFedAs
        B.SaleAccHeadPost = M.SaleAccHeadPost
        B.SalePartyHeadPost = M.SalePartyHeadPost
        B.SaleSpcAccHere = M.SaleSpcAccHere
        B.SaleSpcPartyHere = M.SaleSpcPartyHere
        B.SaleAdjustInAmt = M.SaleAdjustInAmt
        B.SaleAdjustPartyAmt = M.SaleAdjustPartyAmt
        B.PurAccHeadPost = M.PurAccHeadPost
        B.PurPartyHeadPost = M.PurPartyHeadPost
        B.PurSpcAccHere = M.PurSpcAccHere
        B.PurSpcPartyHere = M.PurSpcPartyHere
        B.PurAdjustInAmt = M.PurAdjustInAmt
        B.PurAdjustPartyAmt = M.PurAdjustPartyAmt
        Return B
    End Function

    ''' <summary>
    ''' Sets the saved voucher's total (Tran1.VchAmtBaseCur) to the sum of the amounts of its item
    ''' rows below SrNo 1000 (the consumed rows of a stock journal or production are left out) and
    ''' its bill sundry rows.
    ''' </summary>
    Public Sub AfterSaveRegenerate(ByVal VchCode As Long, ByVal VchType As Integer, ByVal Vch As InventryVoucherUDT.TranSaleVchHeaderDetails)
        Exec("Update Tran1 Set VchAmtBaseCur = (Select IfNull(Sum(Value3), 0) From Tran2 Where Tran2.VchCode = Tran1.VchCode And ((RecType = 2 And SrNo < 1000) Or RecType = 3)) Where VchCode = ?", VchCode)
    End Sub

End Class
