' Stands in for the target program's add-on library (DEN21): saving an accounting voucher (payment,
' receipt, journal, contra, debit and credit notes) into the target company.

Public Class AccountingVoucherUDT

    ''' <summary>An accounting voucher: its header, ledger rows and the GST and bill details.</summary>
    Public Structure udtAccountingVch
        Public Vchcode As Long
        Public VchType As Integer
        Public VchDate As Date
        Public VchNo As String
        Public AutoVchNo As Long
        Public ExternalVchId As String
        Public SeriesCode As Long
        Public PartyCode As Long
        Public VchAmt As Double
        Public CurrencyCode As Long
        Public CurrencyRate As Double
        Public PDCType As Integer
        Public PDCDate As Date
        Public GstNature As String
        Public Narr1 As String
        Public Narr2 As String
        Public NepaliDate As String
        Public NepaliFY As String
        Public OFld() As String
        Public UdtTranBodyDetails() As TranBodyDetails
        Public udtMasterOpnDetails() As BillRefDetails
        Public udtAdvReceiptDetails() As AdvReceiptDetails
        Public udtRegB2BDetails() As RegB2BDetails
        Public udtAccGSTSummaryDetails() As AccGSTSummaryDetails
        Public udtMasterGstPymtDetails As MasterGstPymtDetails
    End Structure

    ''' <summary>A ledger row. DebitAmt and CreditAmt are positive; DC_Nature is 1 debit, 2 credit.</summary>
    Public Structure TranBodyDetails
        Public vchcode As Long
        Public VchType As Integer
        Public VchDate As Date
        Public VchNo As String
        Public SeriesCode As Long
        Public SrNo As Integer
        Public Mastercode1 As Long
        Public DC_Nature As Integer
        Public Amount As Double
        Public DebitAmt As Double
        Public CreditAmt As Double
        Public Narration As String
        Public TransactionType As String
        Public InstType As String
        Public InstNo As String
        Public CurrencyCode As Long
        Public CurrencyRate As Double
        Public Saleman1 As Long
        Public Saleman2 As Long
        Public Saleman3 As Long
        Public SalemanMode1 As Integer
        Public SalemanMode2 As Integer
        Public SalemanMode3 As Integer
        Public SalemanPer1 As Double
        Public SalemanPer2 As Double
        Public SalemanPer3 As Double
        Public SalemanAmt1 As Double
        Public SalemanAmt2 As Double
        Public SalemanAmt3 As Double
        Public SpcSalemanApplied1 As Boolean
        Public SpcSalemanApplied2 As Boolean
        Public SpcSalemanApplied3 As Boolean
        Public NepaliDate As String
        Public NepaliFY As String
    End Structure

    ''' <summary>A GST row of a debit or credit note or an advance receipt.</summary>
    Public Structure AdvReceiptDetails
        Public SrNo As Integer
        Public PartyCode As Long
        Public PartyStateCode As Long
        Public StateCode As Long
        Public RefNo As String
        Public Dated As Date
        Public LocalInterstate As Integer
        Public AdvAmt As Double
        Public TaxAmt As Double
        Public TaxRate As Double
        Public CGSTPer As Double
        Public SGSTPer As Double
        Public IGSTPer As Double
        Public CGSTAmt As Double
        Public SGSTAmt As Double
        Public IGSTAmt As Double
        Public HSNNo As String
        Public UNIT As Long
        Public ITC As ITCEligibility
        Public TranNature As Integer
    End Structure

    ''' <summary>A GST row of a registered (B2B) expense.</summary>
    Public Structure RegB2BDetails
        Public Party As String
        Public PartyCode As Long
        Public AccountName As String
        Public AccountCode As Long
        Public State As String
        Public StateCode As String
        Public ParyStateCode As Long
        Public ActCentral As Integer
        Public ActCentralCode As Long
        Public PurInvNo As String
        Public PurInvDate As String
        Public HSNCode As String
        Public Unit As String
        Public UnitCode As Long
        Public TaxCat As Long
        Public TypeOfDealer As Integer
        Public ITC As String
        Public ItCCode As Integer
        Public Taxableamt As Double
        Public GstRate As Double
        Public CGStRate As Double
        Public SGStRate As Double
        Public IGStRate As Double
        Public CGST As Double
        Public SGST As Double
        Public IGST As Double
    End Structure

    ''' <summary>A GST summary row (RCM, unregistered, exempt and composition expenses).</summary>
    Public Structure AccGSTSummaryDetails
        Public VchCode As Long
        Public SrNo As Integer
        Public RecType As Integer
        Public ItemCode As Long
        Public PartyCode As Long
        Public PartyState As Long
        Public PartyStateCode As Long
        Public CompState As Long
        Public CompStateCode As Long
        Public TaxCat As Long
        Public UnitCode As Long
        Public HSNCode As String
        Public RefNo As String
        Public SENo As String
        Public OrgVchNo As String
        Public OrgVchDate As Date
        Public LocalInterstate As Integer
        Public RCMNature As Integer
        Public ITCIlligibility As Integer
        Public TypeOfDealear As Integer
        Public GSTRepBasis As Integer
        Public ZeroTaxType As Integer
        Public TaxOnMrp As Integer
        Public STPTCode As Long
        Public ItmMainQty As Double
        Public ItmAltQty As Double
        Public ItmSubQty As Double
        Public ActualAmt As Double
        Public TaxAmt As Double
        Public TaxRate As Double
        Public CGSTPer As Double
        Public SGSTPer As Double
        Public IGSTPer As Double
        Public CGSTAmt As Double
        Public SGSTAmt As Double
        Public IGSTAmt As Double
        Public ACessRate As Double
        Public ACessAmt As Double
        Public Surcharge As Double
        Public SurchargeAmt As Double
    End Structure

    ''' <summary>The challan of a GST payment to government.</summary>
    Public Structure MasterGstPymtDetails
        Public PayMentType As String
        Public PayMentID As String
        Public I1 As Integer
        Public RecType As String
        Public RecTypeID As String
        Public Description As String
        Public PeriodEnding As Date
        Public TaxCGST As Double
        Public TaxSGST As Double
        Public TaxIGST As Double
        Public TotalTax As Double
        Public IntCGST As Double
        Public IntSGST As Double
        Public IntIGST As Double
        Public TotalInt As Double
        Public PenlCGST As Double
        Public PenlSGST As Double
        Public PenlIGST As Double
        Public TotalPen As Double
        Public LateFCGST As Double
        Public LateFSGST As Double
        Public LateFIGST As Double
        Public TotalLatefee As Double
        Public ChallaNo As String
        Public ChallanDate As Date
        Public ChequeNo As String
        Public ChequeDate As Date
        Public BankName As String
        Public BankCode As String
    End Structure

    ''' <summary>
    ''' Saves the voucher: its header into Tran1 under Vch.Vchcode (a new code when 0) and its
    ''' ledger rows into Tran2 as RecType 1 (Value1 the amount, credit positive, debit negative),
    ''' replacing the rows saved before under that code. Rows without an account are left out.
    ''' Raises on failure. Gives the voucher's VchCode. The other arguments are not needed.
    ''' </summary>
    Public Function SetAccvchDetails(ByVal Vch As udtAccountingVch, ByVal VchType As Integer, ByVal UserName As String, ByVal BooksFrom As Date, ByVal LockDate As Date) As Long
        Dim Lines As New List(Of Vouchers.Line)
        If Vch.UdtTranBodyDetails IsNot Nothing Then
            For Each Row As TranBodyDetails In Vch.UdtTranBodyDetails
                If Row.Mastercode1 = 0 Then Continue For
                Lines.Add(New Vouchers.Line With {.SrNo = Row.SrNo, .RecType = 1, .MasterCode1 = Row.Mastercode1, .Value1 = Row.CreditAmt - Row.DebitAmt, .Narration = Row.Narration})
            Next
        End If
        Return Vouchers.Save(Vch.Vchcode, VchType, Vch.VchDate, Vch.VchNo, Vch.AutoVchNo, Vch.ExternalVchId, Vch.SeriesCode, Vch.PartyCode, 0, Vch.VchAmt, Lines, Nothing)
    End Function

End Class
