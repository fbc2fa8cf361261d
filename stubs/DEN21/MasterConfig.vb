' Stands in for the target program's add-on library (DEN21): opening the target company, checking its
' settings, and saving and loading its masters (Master1). The structures are in MasterConfig.Types.vb.
'
' Masters the program creates get codes above 5000 (codes under 5000 are the target's own). Besides
' Code, MasterType, Name, Alias, PrintName and ParentGrp (the group, or the material centre's group),
' each kind keeps these fields in these Master1 columns:
'   account (2)        B1 BillByBill, B2 MultiCurrency, B4 EnableBudget, B6 MaintainCr, I1 CreditDayPur,
'                      I2 CreditDaySale, D1 MaxCrLmt, CM3 salesman, CM6/CM7 default sale/purchase type,
'                      C2 ChequeName
'   item group (5)     C2 HSNCode, CM5 TaxCate
'   item (6)           CM1/CM2/CM10 main/alternate/sub unit, D1/I9 AltConFact/AltConType,
'                      D5/I10 SubConFact/subConType, CM3/CM4 sale/purchase account, CM8 TaxCategory,
'                      CM9 VenderName, HSNCode, D2/D3/D4 MRP/sale/purchase price, B2 BatchWise,
'                      B22 SerialNoWise, B25 ParameterDet
'   unit (8)           C2 GSTEReturn, C3 EWayBill, C4 EInvoice
'   bill sundry (9)    I1 Type, I2 BSFedAs, I5 Nature, D2 DefaultValue, CM1/CM3 sale account/party head,
'                      CM2/CM4 purchase account/party head, B11..B14 sale/purchase specific account and
'                      party here, B15..B18 sale/purchase adjust in amount and party amount
'   material centre (11) CM1 StockAccount, CM2 default bin, B1 ReflectBSheet
'   sale/purchase type (13/14) CM1 GoodsAcc, I1 Region, I2 TaxType
'   bill of material (15) CM1 ItemProduce, V2 unit, D1 Qty, CM3/CM4 default generate/consume centre
'   salesman (19)      CM1 credit account, CM2/CM4 debit sale/purchase account, D1 Commision, I1 CommMode
'   tax category (25)  I1 Type, D1 CGST, D8 SGST, D2 IGST, D3 cess, D14 additional cess
' Voucher series are MasterType 23 with I1 the voucher type; bins are MasterType 46 under their
' material centre. An item group's I1..I3 say whether its items' parameters 1..3 are chosen from a
' list (non-zero); the list entries are MasterType 47 under the group, with I1 the parameter number.

Imports System.Xml

Partial Public Class MasterConfig

    ''' <summary>The text ActivateAddOn and the Set...Master methods give on success.</summary>
    Private Const Success As String = "Sucess"

    ''' <summary>The code of the master saved by the last Set...Master call; 0 when it was not saved.</summary>
    Public AfterSaveMasterCode As Long

    ''' <summary>How many settings CheckConfig found different, and which.</summary>
    Public UDT_COunt As Integer
    Public UDT_MismatchConfig() As udtMismatchConfig

    ' Whether ActivateAddOn opened Target.Conn itself (and so DeActivateAddOn closes it).
    Private Shared OwnConnection As Boolean

    ''' <summary>
    ''' Opens the target company named by Conn (a connection string, or an ADODB.Connection to use as
    ''' it is) for every class of the library. DbConn (the same company's database) and Model
    ''' (Acc_Model or SQL_Model) are not needed here. Gives "Sucess", or the error text when the
    ''' company can't be opened.
    ''' </summary>
    Public Function ActivateAddOn(ByVal Conn As Object, ByVal DbConn As Object, ByVal Model As String) As String
        Try
            DeActivateAddOn()
            If TypeOf Conn Is ADODB.Connection Then
                Target.Conn = DirectCast(Conn, ADODB.Connection)
                If Target.Conn.State = ADODB.ObjectStateEnum.adStateClosed Then Target.Conn.Open()
                OwnConnection = False
            Else
                Target.Conn = New ADODB.Connection
                OwnConnection = True
                Target.Conn.Open(CStr(Conn))
            End If
            Scalar("Select Count(*) From Master1")
            Return Success
        Catch ex As Exception
            DeActivateAddOn()
            Return ex.Message
        End Try
    End Function

    ''' <summary>Lets go of the target company, closing it when ActivateAddOn opened it.</summary>
    Public Sub DeActivateAddOn()
        If Target.Conn IsNot Nothing AndAlso OwnConnection AndAlso Target.Conn.State <> ADODB.ObjectStateEnum.adStateClosed Then Target.Conn.Close()
        Target.Conn = Nothing
        OwnConnection = False
    End Sub

    ''' <summary>
    ''' Compares the settings listed in the XML file, each an element with attributes Name and Value
    ''' (for example &lt;Setting Name="EnableItemLevelMC" Value="0" /&gt;), with the Name/Value rows of
    ''' the target's Config table. Each difference (a missing row counts as an empty value) is added to
    ''' UDT_MismatchConfig and counted in UDT_COunt.
    ''' </summary>
    Public Sub CheckConfig(ByVal XmlFile As String)
        Dim Doc As New XmlDocument
        Doc.Load(XmlFile)
        Dim Found As New List(Of udtMismatchConfig)
        For Each Setting As XmlElement In Doc.SelectNodes("//*[@Name]")
            Dim Name As String = Setting.GetAttribute("Name")
            Dim Expected As String = Setting.GetAttribute("Value")
            Dim Actual As String = CStr(If(Scalar("Select Value From Config Where Name = ?", Name), ""))
            If Actual.Trim() <> Expected.Trim() Then
                Found.Add(New udtMismatchConfig With {.SettingName = Name, .ExpectedValue = Expected, .TargetValue = Actual})
            End If
        Next
        UDT_MismatchConfig = Found.ToArray()
        UDT_COunt = Found.Count
    End Sub

    ''' <summary>Compacts the company file (SQLite VACUUM). TempFile and Password are not needed.</summary>
    Public Sub CompactDatabase(ByVal DbFile As String, ByVal TempFile As String, ByVal Password As String)
        Dim Db As New ADODB.Connection
        Db.Open("Data Source=" & DbFile)
        Try
            Db.Execute("VACUUM")
        Finally
            Db.Close()
        End Try
    End Sub

    Public Function SetAccountGrpMaster(ByVal M As udtMasterAccGrp, ByVal UserName As String) As String
        Return SaveMaster(1, M.MasterCode, M.Name, M.AliasName, M.Name, M.UnderGrp)
    End Function

    Public Function SetAccountMaster(ByVal M As udtMasterAcc, ByVal UserName As String) As String
        Return SaveMaster(2, M.MasterCode, M.Name, M.AliasName, M.PrintName, M.UnderGrp,
                          "B1", M.BillByBill, "B2", M.MultiCurrency, "B4", M.EnableBudget, "B6", M.MaintainCr,
                          "I1", M.CreditDayPur, "I2", M.CreditDaySale, "D1", M.MaxCrLmt, "CM3", M.udtSalemanDetails.SalesmanName1,
                          "CM6", M.DefaultSaleType, "CM7", M.DefaultPurcType, "C2", M.ChequeName)
    End Function

    Public Function SetItemGrpMaster(ByVal M As udtMasterItemGrp, ByVal UserName As String) As String
        Return SaveMaster(5, M.MasterCode, M.Name, M.AliasName, M.Name, M.UnderGrp, "C2", M.HSNCode, "CM5", M.TaxCate)
    End Function

    Public Function SetItemMaster(ByVal M As udtMasterItem, ByVal UserName As String) As String
        Return SaveMaster(6, M.MasterCode, M.Name, M.AliasName, M.PrintName, M.UnderGrp,
                          "CM1", M.MainUnit, "CM2", M.AltUnit, "CM10", M.SubUnit, "D1", M.AltConFact, "I9", M.AltConType,
                          "D5", M.SubConFact, "I10", M.subConType, "CM3", M.SalesAccName, "CM4", M.PurAccName,
                          "CM8", M.TaxCategory, "CM9", M.VenderName, "HSNCode", M.HSNCodeGST, "D2", M.MainMRPPrice,
                          "D3", M.MainSalePrice, "D4", M.MainPurPrice, "B2", M.BatchWise, "B22", M.SerialNoWise, "B25", M.ParameterDet)
    End Function

    Public Function SetUnitMaster(ByVal M As udtMasterUnit, ByVal UserName As String) As String
        Return SaveMaster(8, M.MasterCode, M.Name, M.AliasName, M.PrintName, 0, "C2", M.GSTEReturn, "C3", M.EWayBill, "C4", M.EInvoice)
    End Function

    Public Function SetBillSundryMaster(ByVal M As udtMasterBillSundry, ByVal UserName As String) As String
        Return SaveMaster(9, M.MasterCode, M.Name, M.AliasName, M.PrintName, 0,
                          "I1", M.Type, "I2", M.BSFedAs, "I5", M.Nature, "D2", M.DefaultValue,
                          "CM1", M.SaleAccHeadPost, "CM2", M.PurAccHeadPost, "CM3", M.SalePartyHeadPost, "CM4", M.PurPartyHeadPost,
                          "B11", M.SaleSpcAccHere, "B12", M.SaleSpcPartyHere, "B13", M.PurSpcAccHere, "B14", M.PurSpcPartyHere,
                          "B15", M.SaleAdjustInAmt, "B16", M.SaleAdjustPartyAmt, "B17", M.PurAdjustInAmt, "B18", M.PurAdjustPartyAmt)
    End Function

    Public Function SetMCGrpMaster(ByVal M As udtMasterMCGrp, ByVal UserName As String) As String
        Return SaveMaster(10, M.MasterCode, M.Name, M.AliasName, M.Name, M.UnderGrp)
    End Function

    Public Function SetMCMaster(ByVal M As udtMasterMC, ByVal UserName As String) As String
        Return SaveMaster(11, M.MasterCode, M.Name, M.AliasName, M.PrintName, M.Group, "CM1", M.StockAccount, "B1", M.ReflectBSheet)
    End Function

    Public Function SetSaleTypeMaster(ByVal M As udtMasterSalePurchaseType, ByVal UserName As String) As String
        Return SaveMaster(13, M.MasterCode, M.Name, "", M.Name, 0, "CM1", M.GoodsAcc, "I1", M.Region, "I2", M.TaxType)
    End Function

    Public Function SetPurchaseTypeMaster(ByVal M As udtMasterSalePurchaseType, ByVal UserName As String) As String
        Return SaveMaster(14, M.MasterCode, M.Name, "", M.Name, 0, "CM1", M.GoodsAcc, "I1", M.Region, "I2", M.TaxType)
    End Function

    Public Function SetBomMaster(ByVal M As udtMasterBOM, ByVal UserName As String) As String
        Return SaveMaster(15, M.MasterCode, M.Name, M.AliasName, M.Name, 0, "CM1", M.ItemProduce, "V2", M.Unit, "D1", M.Qty,
                          "CM3", M.DefaultMCGenerate, "CM4", M.DefaultMCConsume)
    End Function

    Public Function SetSaleManMaster(ByVal M As udtMasterSalesMan, ByVal UserName As String) As String
        Return SaveMaster(19, M.MasterCode, M.Name, M.AliasName, M.PrintName, 0, "CM1", M.SalesManCreditAcc,
                          "CM2", M.SalesManDebitSaleAmt, "CM4", M.SalesManDebitPurAmt, "D1", M.Commision, "I1", M.CommMode)
    End Function

    Public Function SetTaxCategoryMaster(ByVal M As udtMasterTaxCategory, ByVal UserName As String) As String
        Return SaveMaster(25, M.MasterCode, M.Name, "", M.Name, 0, "I1", M.Type, "D1", M.TaxCGST, "D8", M.TaxSGST, "D2", M.TaxIGST,
                          "D3", M.SpecifyCessRate, "D14", M.SpecifyACessRate)
    End Function

    Public Function SetGeneralMaster(ByVal M As udtMasterGeneral, ByVal UserName As String) As String
        Return SaveMaster(M.MasterType, M.MasterCode, M.Name, M.AliasName, M.PrintName, 0)
    End Function

    ''' <summary>
    ''' Saves a master of MasterType under Code, a new code above 5000 when 0, with the given
    ''' (column name, value) pairs, and sets AfterSaveMasterCode. A name another master of the type
    ''' already has is refused. Gives "Sucess" or the reason it was not saved.
    ''' </summary>
    Private Function SaveMaster(ByVal MasterType As Integer, ByVal Code As Long, ByVal Name As String, ByVal AliasName As String,
                                ByVal PrintName As String, ByVal ParentGrp As Long, ByVal ParamArray Columns() As Object) As String
        AfterSaveMasterCode = 0
        Try
            If Name Is Nothing OrElse Name.Trim() = "" Then Return "Master Name Is Blank"
            If Scalar("Select Code From Master1 Where MasterType = ? And Name = ? COLLATE NOCASE And Code <> ?", MasterType, Name, Code) IsNot Nothing Then
                Return "Master Name Already Exist"
            End If
            If Code = 0 Then
                Code = CLng(Scalar("Select Max(IfNull(Max(Code), 0), 5000) + 1 From Master1"))
                Exec("Insert Into Master1 (Code, MasterType) Values (?, ?)", Code, MasterType)
            ElseIf Scalar("Select Code From Master1 Where Code = ?", Code) Is Nothing Then
                Return "Master Not Found (Code : " & Code & ")"
            End If

            Dim Sql As String = "Update Master1 Set Name = ?, Alias = ?, PrintName = ?, ParentGrp = ?"
            Dim Values As New List(Of Object) From {Name, If(AliasName, ""), If(PrintName, ""), ParentGrp}
            For I As Integer = 0 To Columns.Length - 1 Step 2
                Sql &= ", " & CStr(Columns(I)) & " = ?"
                Values.Add(If(Columns(I + 1), ""))
            Next
            Values.Add(Code)
            Exec(Sql & " Where Code = ?", Values.ToArray())
            AfterSaveMasterCode = Code
            Return Success
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>The Master1 row of Code, or Nothing.</summary>
    Private Shared Function MasterRow(ByVal Code As Long) As ADODB.Recordset
        Dim Rs As ADODB.Recordset = Query("Select * From Master1 Where Code = ?", Code)
        If Rs.EOF Then Return Nothing
        Return Rs
    End Function

    ''' <summary>The item master saved under Code, as far as Master1 keeps it; empty when there is none.</summary>
    Public Function LoadItemMaster(ByVal Code As Long, ByVal ParamArray NotNeeded() As Object) As udtMasterItem
        Dim M As New udtMasterItem
        Dim Rs As ADODB.Recordset = MasterRow(Code)
        If Rs Is Nothing Then Return M
        M.MasterCode = Code
        M.Name = Value(Rs, "Name")
        M.AliasName = Value(Rs, "Alias")
        M.PrintName = Value(Rs, "PrintName")
        M.UnderGrp = Value(Rs, "ParentGrp")
        M.MainUnit = Value(Rs, "CM1")
        M.AltUnit = Value(Rs, "CM2")
        M.SubUnit = Value(Rs, "CM10")
        M.AltConFact = Value(Rs, "D1")
        M.AltConType = Value(Rs, "I9")
        M.SubConFact = Value(Rs, "D5")
        M.subConType = Value(Rs, "I10")
        M.SalesAccName = Value(Rs, "CM3")
        M.PurAccName = Value(Rs, "CM4")
        M.TaxCategory = Value(Rs, "CM8")
        M.VenderName = Value(Rs, "CM9")
        M.HSNCodeGST = Value(Rs, "HSNCode")
        M.MainMRPPrice = Value(Rs, "D2")
        M.MainSalePrice = Value(Rs, "D3")
        M.MainPurPrice = Value(Rs, "D4")
        M.BatchWise = Value(Rs, "B2")
        M.SerialNoWise = Value(Rs, "B22")
        M.ParameterDet = Value(Rs, "B25")
        Return M
    End Function

    ''' <summary>The account master saved under Code, as far as Master1 keeps it; empty when there is none.</summary>
    Public Function LoadAccMaster(ByVal Code As Long, ByVal ParamArray NotNeeded() As Object) As udtMasterAcc
        Dim M As New udtMasterAcc
        Dim Rs As ADODB.Recordset = MasterRow(Code)
        If Rs Is Nothing Then Return M
        M.MasterCode = Code
        M.Name = Value(Rs, "Name")
        M.AliasName = Value(Rs, "Alias")
        M.PrintName = Value(Rs, "PrintName")
        M.UnderGrp = Value(Rs, "ParentGrp")
        M.MultiCurrency = Value(Rs, "B2")
        M.BillByBill = Value(Rs, "B1")
        M.EnableBudget = Value(Rs, "B4")
        M.MaintainCr = Value(Rs, "B6")
        M.CreditDayPur = Value(Rs, "I1")
        M.CreditDaySale = Value(Rs, "I2")
        M.MaxCrLmt = Value(Rs, "D1")
        M.udtSalemanDetails.SalesmanName1 = Value(Rs, "CM3")
        M.DefaultSaleType = Value(Rs, "CM6")
        M.DefaultPurcType = Value(Rs, "CM7")
        M.ChequeName = Value(Rs, "C2")
        Return M
    End Function

    ''' <summary>The bill sundry master saved under Code, as far as Master1 keeps it; empty when there is none.</summary>
    Public Shared Function LoadBSundryMaster(ByVal Code As Long) As udtMasterBillSundry
        Dim M As New udtMasterBillSundry
        Dim Rs As ADODB.Recordset = MasterRow(Code)
        If Rs Is Nothing Then Return M
        M.MasterCode = Code
        M.Name = Value(Rs, "Name")
        M.AliasName = Value(Rs, "Alias")
        M.PrintName = Value(Rs, "PrintName")
        M.Type = Value(Rs, "I1")
        M.BSFedAs = Value(Rs, "I2")
        M.Nature = Value(Rs, "I5")
        M.DefaultValue = Value(Rs, "D2")
        M.SaleAccHeadPost = Value(Rs, "CM1")
        M.PurAccHeadPost = Value(Rs, "CM2")
        M.SalePartyHeadPost = Value(Rs, "CM3")
        M.PurPartyHeadPost = Value(Rs, "CM4")
        M.SaleSpcAccHere = Value(Rs, "B11")
        M.SaleSpcPartyHere = Value(Rs, "B12")
        M.PurSpcAccHere = Value(Rs, "B13")
        M.PurSpcPartyHere = Value(Rs, "B14")
        M.SaleAdjustInAmt = Value(Rs, "B15")
        M.SaleAdjustPartyAmt = Value(Rs, "B16")
        M.PurAdjustInAmt = Value(Rs, "B17")
        M.PurAdjustPartyAmt = Value(Rs, "B18")
        Return M
    End Function

    ''' <summary>
    ''' For an item (or an item group), the parameter settings of its group: Para1..Para3 non-zero
    ''' when that parameter is chosen from a list, and ParamGrpCode the group's code. All 0 when there
    ''' is no such group.
    ''' </summary>
    Public Sub GetParamGrpConfig(ByVal Code As Long, ByRef Para1 As Integer, ByRef Para2 As Integer, ByRef Para3 As Integer,
                                 Optional ByVal A As Integer = 0, Optional ByVal B As Integer = 0, Optional ByRef ParamGrpCode As Long = 0)
        Para1 = 0 : Para2 = 0 : Para3 = 0 : ParamGrpCode = 0
        Dim Rs As ADODB.Recordset = MasterRow(Code)
        If Rs IsNot Nothing AndAlso CInt(Value(Rs, "MasterType")) = 6 Then Rs = MasterRow(CLng(Value(Rs, "ParentGrp")))
        If Rs Is Nothing OrElse CInt(Value(Rs, "MasterType")) <> 5 Then Exit Sub
        Para1 = Value(Rs, "I1")
        Para2 = Value(Rs, "I2")
        Para3 = Value(Rs, "I3")
        ParamGrpCode = Value(Rs, "Code")
    End Sub

    ''' <summary>The code of the list entry Name of parameter ParamNo (1..3) of the group ParamGrpCode; 0 when there is none.</summary>
    Public Function MasterParameterName2Code(ByVal Name As String, ByVal ParamNo As Integer, ByVal ParamGrpCode As Long) As Long
        Return CLng(If(Scalar("Select Code From Master1 Where MasterType = 47 And ParentGrp = ? And I1 = ? And Name = ? COLLATE NOCASE", ParamGrpCode, ParamNo, If(Name, "")), 0))
    End Function

End Class
