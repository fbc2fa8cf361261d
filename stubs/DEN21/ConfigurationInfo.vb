' Stands in for the target program's add-on library (DEN21): the target company's settings, read
' from the Name/Value rows of its Config table ("1" or "True" is yes).

Public Class ConfigurationInfo

    Public Structure udtAccountConfiguration
        Public udtAccountBillByBillConfigDet As AccountBillByBillConfig
    End Structure

    Public Structure AccountBillByBillConfig
        Public MaintainNonPartyAccBillByBill As Boolean
    End Structure

    Public Structure udtInventoryConfiguration
        Public udtInvMultiGodownDet As InvMultiGodownConfig
        Public udtInvParameterDet As InvParameterConfig
    End Structure

    Public Structure InvMultiGodownConfig
        Public EnableItemLevelMC As Boolean
    End Structure

    Public Structure InvParameterConfig
        Public MaintainBarcode As Boolean
    End Structure

    ''' <summary>GST settings; the program declares one but reads nothing from it.</summary>
    Public Structure udtGSTInfoConfiguration
        Public EnableGST As Boolean
    End Structure

    Public Function LoadConfigAccount() As udtAccountConfiguration
        Dim Config As udtAccountConfiguration
        Config.udtAccountBillByBillConfigDet.MaintainNonPartyAccBillByBill = Setting("MaintainNonPartyAccBillByBill")
        Return Config
    End Function

    Public Function LoadConfigInventory() As udtInventoryConfiguration
        Dim Config As udtInventoryConfiguration
        Config.udtInvMultiGodownDet.EnableItemLevelMC = Setting("EnableItemLevelMC")
        Config.udtInvParameterDet.MaintainBarcode = Setting("MaintainBarcode")
        Return Config
    End Function

    Private Shared Function Setting(ByVal Name As String) As Boolean
        Dim V As String = CStr(If(Scalar("Select Value From Config Where Name = ?", Name), "")).Trim()
        Return V = "1" OrElse String.Equals(V, "True", StringComparison.OrdinalIgnoreCase)
    End Function

End Class
