' Stands in for the target program's add-on library (DEN21): looking masters up in the target
' company's Master1 (see MasterConfig.vb for which columns hold what).

Public Class MasterService

    ''' <summary>The code of the master of MasterType called Name (case ignored); 0 when there is none.</summary>
    Public Function MasterName2Code(ByVal Name As String, ByVal MasterType As Integer, Optional ByVal NotNeeded As Long = 0) As Long
        Return CLng(If(Scalar("Select Code From Master1 Where MasterType = ? And Name = ? COLLATE NOCASE", MasterType, If(Name, "")), 0))
    End Function

    ''' <summary>The code of the voucher series (MasterType 23) called Name for voucher type VchType; 0 when there is none.</summary>
    Public Function MasterSeriesName2Code(ByVal Name As String, ByVal VchType As Integer) As Long
        Return CLng(If(Scalar("Select Code From Master1 Where MasterType = 23 And I1 = ? And Name = ? COLLATE NOCASE", VchType, If(Name, "")), 0))
    End Function

    ''' <summary>The default bin (CM2) of the material centre MCCode; 0 when it has none.</summary>
    Public Function MasterMC2BinDefCode(ByVal MCCode As Long) As Long
        Return CLng(If(Scalar("Select CM2 From Master1 Where Code = ? And MasterType = 11", MCCode), 0))
    End Function

    ''' <summary>The group (ParentGrp) of the master Code; 0 when there is none.</summary>
    Public Function MasterCode2ParGrpCode(ByVal Code As Long) As Long
        Return CLng(If(Scalar("Select ParentGrp From Master1 Where Code = ?", Code), 0))
    End Function

End Class

Public Class NewMasterService

    ''' <summary>What a voucher row needs of an item: its name, units and conversion factors.</summary>
    Public Structure udtMasterItem
        Public Name As String
        Public MainUnit As Long
        Public AltUnit As Long
        Public SubUnit As Long
        Public AltConFact As Double
        Public AltConType As Integer
        Public SubConFact As Double
        Public subConType As Integer
    End Structure

    ''' <summary>The item saved under ItemCode; empty when there is none. The other arguments are not needed.</summary>
    Public Function LoadItemInfo_Vch(ByVal ItemCode As Long, ByVal ParamArray NotNeeded() As Object) As udtMasterItem
        Dim M As MasterConfig.udtMasterItem = New MasterConfig().LoadItemMaster(ItemCode)
        Dim Item As udtMasterItem
        Item.Name = M.Name
        Item.MainUnit = M.MainUnit
        Item.AltUnit = M.AltUnit
        Item.SubUnit = M.SubUnit
        Item.AltConFact = M.AltConFact
        Item.AltConType = M.AltConType
        Item.SubConFact = M.SubConFact
        Item.subConType = M.subConType
        Return Item
    End Function

End Class
