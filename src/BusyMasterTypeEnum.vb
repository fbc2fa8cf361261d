''' <summary>
''' The source company's master types, as Master1.MasterType holds them (the numbers InitMasterUdt
''' switches on).
''' </summary>
Public Enum BusyMasterTypeEnum
    AccountGroups = 1
    Accounts = 2
    ItemGroups = 5
    Items = 6
    ItemUnits = 8
    BillSundry = 9
    CostCenterGroups = 10
    CostCenters = 11
    SaleType = 13
    PurchaseType = 14
    BillOfMaterial = 15
    SalesMan = 19
    Tax_Rule = 25
End Enum
