' Stands in for the target program's add-on library (DEN21): the enumerations the program uses.

''' <summary>Master types, by the numbers stored in Master1.MasterType.</summary>
Public Enum enm_Masters
    Party = 2
    Currency = 7
    Unit = 8
    TaxCategory = 25
    OtherState = 56
    RefGroup = 115
End Enum

''' <summary>Debit or credit side, as 1 and 2 (the program's MasterDrCr2Code gives 1 for "D").</summary>
Public Enum DrCr_Enum
    Dr = 1
    Cr = 2
End Enum

''' <summary>Input tax credit eligibility of a GST detail row.</summary>
Public Enum ITCEligibility
    NA = 0
    Fully_Eligible_Credit = 1
    Partialy_Eligilbe_Credit = 2
    IneligbleCredit = 3
End Enum

''' <summary>GST nature of a purchase-side debit or credit note row.</summary>
Public Enum GSTNatureOnLessAdvnReceipt
    Normal = 0
    Purchase_Return = 1
    Purchase_Excluded = 2
    QuantChange = 3
    PriceChange = 4
    RateDifferentials = 5
    Penalty_WEE_Act195 = 6
    Penalty_NotDuebreach_Act_212 = 7
    Other = 8
End Enum

''' <summary>GST nature of a sale-side debit or credit note row.</summary>
Public Enum GSTNatureOnLessAdvnReceipt1
    Normal = 0
    SaleExcluded = 1
    DiscountReceived = 2
    QuantChange = 3
    PriceChange = 4
    RateDifferentails = 5
    SaleReturn = 6
    Damages = 7
    BadDebts = 8
    InRespofGovtInsurance = 9
    DueToLimitationOfLaw = 10
End Enum
