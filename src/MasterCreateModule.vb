Imports ADODB
Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum
Imports DEN21
Imports DEN21.MasterConfig
Imports System.IO

Module MasterCreateModule
    ''' <summary>
    ''' Shared MasterConfig through which every master is saved; after each Set call its
    ''' AfterSaveMasterCode holds the code of the saved master, which InitMasterUdt and
    ''' InitMasterGeneralUdt copy into Last_Master_Created.
    ''' </summary>
    Dim C_MC As New MasterConfig
    Public C_EQ As New ExecuteQuery
    Dim InValMSG As String
    ''' <summary>
    ''' Provides the MasterName2Code lookups by name and master type, used to find existing masters
    ''' and fallback entries such as "None". It also provides MasterMC2BinDefCode, which gives the
    ''' default bin of a material centre.
    ''' </summary>
    Public C_MS As New MasterService
    Public C_NMS As New NewMasterService
    Public C_Addon As New ExternalVoucherUDT
    ''' <summary>
    ''' Code of the master saved by the most recent InitMasterUdt or InitMasterGeneralUdt dispatch,
    ''' or zero when the Add routine returned without calling a Set method. Callers must read it
    ''' right after the dispatch, because any nested CreateMasterAuto call resets it to zero.
    ''' </summary>
    Public Last_Master_Created As Long

    ''' <summary>
    ''' When True, each Add routine stores the code found by name in MasterCode before saving, so
    ''' the Set call receives the existing code. When False, the code is only checked and MasterCode
    ''' stays zero.
    ''' </summary>
    Public ModifyExistingMaster As Boolean

    ''' <summary>
    ''' Consulted only by AddItemMaster and AddAccountMaster. When it is set, a master already
    ''' present (code above zero and not ended by the range check) is logged as "Master Already
    ''' Exist   !" and not saved.
    ''' </summary>
    Public ImportNewMasterOnly As Boolean = False
    ''' <summary>
    ''' Plain-text log lines written by SaveStrInArray at index UDT_Row, which then advances.
    ''' Nothing in this module grows the array, so the caller must size it for every line expected.
    ''' </summary>
    Public UDT_LogArray() As String
    Public UDT_Row As Long
    Public UdtActConfig As New ConfigurationInfo.udtAccountConfiguration
    Public UdtGStConfig As New ConfigurationInfo.udtGSTInfoConfiguration
    Public UdtInvConfig As New ConfigurationInfo.udtInventoryConfiguration
    ''' <summary>
    ''' Status text of the last SaveLog call; an empty status is recorded here as "Blank".
    ''' </summary>
    Public LastMasterStatus As String
    Public CurrentRunningPosition As Long
    ''' <summary>
    ''' Returns the target code for a source master given by its code and type, creating the master
    ''' when no master with that name and type exists yet. Zero means no reference, no source row,
    ''' or no save, and it is the value every Add routine stores for an unresolved reference.
    ''' </summary>
    Public Function CreateMasterAuto(ByVal P_MastCode As Long, ByVal P_MasterType As Integer) As Long
        ' Any error here resumes at the next statement instead of reaching the caller, and that
        ' includes an error raised inside the Add routine reached through InitMasterUdt. Such an
        ' error resumes at the assignment from Last_Master_Created, which InitMasterUdt zeroed
        ' before dispatching, so the caller gets 0.
        On Error Resume Next

        ' A zero reference field, such as an empty ParentGrp or CM column, short-circuits here, so
        ' no name lookup or query is made for it.
        If P_MastCode = 0 Then
            CreateMasterAuto = P_MastCode
            Exit Function
        End If


        Dim MasterName As String
        Dim MasterCode As Long
        Dim RS As New ADODB.Recordset
        ' The source code is turned into a name, and that name is looked up under the same type in
        ' the target; a hit returns the existing code. For example, a parent group 125 whose name
        ' already exists in the target as 1043 returns 1043 without reading Master1.
        MasterName = BusyMasterCode2Name(P_MastCode)

        MasterCode = C_MS.MasterName2Code(MasterName, P_MasterType, 0)
        If MasterCode > 0 Then
            CreateMasterAuto = MasterCode
            Exit Function
        End If


        ' A client-side cursor makes RecordCount report the real row count, which the zero-row
        ' test below depends on; with a server-side cursor ADO can report -1.
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RS.Open("Select * From Master1  Where   Code=" & P_MastCode & " and MasterType=" & P_MasterType, BusyConn, adOpenDynamic, adLockBatchOptimistic)

        If RS.RecordCount = 0 Then
            CreateMasterAuto = 0
            Exit Function
        End If

        ' Dispatches on the MasterType stored in the row rather than on P_MasterType. Afterwards
        ' Last_Master_Created holds the code from the Add routine's own Set call, because that
        ' call comes after all the nested CreateMasterAuto calls the routine makes.
        InitMasterUdt(RS.Fields("MasterType").Value, RS)
        CreateMasterAuto = Last_Master_Created
        ' Cleared so that a master this one is built for takes neither code as its own.
        Last_Master_Created = 0 : C_MC.AfterSaveMasterCode = 0
        RS.Close()
    End Function
    ''' <summary>
    ''' Name-based counterpart of CreateMasterAuto for the general masters handled by
    ''' InitMasterGeneralUdt. An empty name returns 0 and an existing name returns its code; any
    ''' type other than those handled there creates nothing and returns 0.
    ''' </summary>
    Public Function CreateMasterGeneralAuto(ByVal P_MastName As String, ByVal P_MasterType As Integer) As Long
        On Error Resume Next
        If P_MastName = "" Then
            CreateMasterGeneralAuto = 0
            Exit Function
        End If

        Dim MasterCode As Long

        Dim RS As New ADODB.Recordset

        MasterCode = C_MS.MasterName2Code(P_MastName, P_MasterType, 0)
        If MasterCode > 0 Then
            CreateMasterGeneralAuto = MasterCode
            Exit Function
        End If

        InitMasterGeneralUdt(P_MastName, P_MasterType)
        ' Read right after the dispatch and then cleared, as in CreateMasterAuto, so a later
        ' dispatch cannot report this code.
        CreateMasterGeneralAuto = Last_Master_Created
        Last_Master_Created = 0 : C_MC.AfterSaveMasterCode = 0

    End Function
    ''' <summary>
    ''' Resets the shared result, calls the Add routine that matches the master type, and publishes
    ''' the code left in C_MC.AfterSaveMasterCode. P_MasterType arrives as a String and is converted
    ''' for each Case comparison; a type without a Case saves nothing and leaves the result at zero.
    ''' Sale and purchase types share AddSaleType, which picks the save call itself.
    ''' </summary>
    Public Sub InitMasterUdt(ByVal P_MasterType As String, ByVal RS As ADODB.Recordset)
        ' Cleared before the dispatch so that an Add routine that exits early without saving
        ' yields zero instead of a code left from an earlier save.
        Last_Master_Created = 0
        C_MC.AfterSaveMasterCode = 0
        Select Case P_MasterType
            Case BusyMasterTypeEnum.AccountGroups
                AddAccountGroup(RS)
            Case BusyMasterTypeEnum.Accounts
                AddAccountMaster(RS)
            Case BusyMasterTypeEnum.ItemGroups
                AddItemGroup(RS)
            Case BusyMasterTypeEnum.Items
                AddItemMaster(RS)
            Case BusyMasterTypeEnum.ItemUnits
                AddItemUnit(RS)
            Case BusyMasterTypeEnum.BillSundry
                AddBillSundry(RS)
            Case BusyMasterTypeEnum.CostCenterGroups
                AddMaterialCenterGroup(RS)
            Case BusyMasterTypeEnum.CostCenters
                AddMaterialCenter(RS)
            Case BusyMasterTypeEnum.SaleType, BusyMasterTypeEnum.PurchaseType
                AddSaleType(RS)
            Case BusyMasterTypeEnum.BillOfMaterial
                AddBomMaster(RS)
            Case BusyMasterTypeEnum.SalesMan
                AddSalesMan(RS)
            Case BusyMasterTypeEnum.Tax_Rule
                AddTaxCategory(RS)
        End Select

        ' Read after the Add routine returns. Nested CreateMasterAuto calls zero
        ' AfterSaveMasterCode once they have read it, so the value here comes from the outer
        ' routine's own save, or is zero if it did not save.
        Last_Master_Created = C_MC.AfterSaveMasterCode
    End Sub

    ''' <summary>
    ''' Creates a general master from just a name: type 108 is logged as a bank and type 70 as a
    ''' transport. The label only fills the log's type column, and every other type saves nothing
    ''' and yields zero.
    ''' </summary>
    Public Sub InitMasterGeneralUdt(ByVal P_MastName As String, ByVal P_MasterType As String)
        Last_Master_Created = 0
        C_MC.AfterSaveMasterCode = 0

        Select Case P_MasterType
            Case 108
                AddGeneralMaster(P_MastName, P_MasterType, "Bank")
            Case 70
                AddGeneralMaster(P_MastName, P_MasterType, "Transport")
        End Select

        Last_Master_Created = C_MC.AfterSaveMasterCode
    End Sub
    ''' <summary>
    ''' Copies an account group, creating its parent group first through CreateMasterAuto so that a
    ''' chain is saved top-down. For A under B under primary C, C is saved first, then B, then A,
    ''' each one receiving the code of the group above it. Most Add routines in this module repeat
    ''' the existence checks below with small changes.
    ''' </summary>
    Public Sub AddAccountGroup(ByVal P_RS As ADODB.Recordset)
        Dim LastMsg As String
        Dim udtMasterAccGrp As New udtMasterAccGrp
        ' In modify mode the code found by name is kept in MasterCode and reaches
        ' SetAccountGrpMaster, so a match of 5000 or more is saved again under its existing code.
        If ModifyExistingMaster Then
            udtMasterAccGrp.MasterCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)
        End If
        ' A match in the range 1 to 4999 ends the routine without saving or logging, so such
        ' masters are never changed. Zero, or 5000 and above, continues.
        If udtMasterAccGrp.MasterCode > 0 And udtMasterAccGrp.MasterCode < 5000 Then Exit Sub

        Dim lastCode As Long
        ' Outside modify mode the same range test runs on a separate variable. MasterCode
        ' therefore stays zero, and a match of 5000 or more still goes to the save call with
        ' MasterCode zero.
        If ModifyExistingMaster = False Then
            lastCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)

            If lastCode > 0 And lastCode < 5000 Then
                Exit Sub
            End If

        End If

        udtMasterAccGrp.Name = P_RS.Fields("Name").Value
        udtMasterAccGrp.AliasName = P_RS.Fields("Alias").Value

        ' A ParentGrp of zero marks a top-level group with UnderGrp zero. Any other value is
        ' resolved, and created if needed, before this group is saved.
        If P_RS.Fields("ParentGrp").Value = 0 Then
            udtMasterAccGrp.PrimaryGrp = True
            udtMasterAccGrp.UnderGrp = 0
        Else

            udtMasterAccGrp.PrimaryGrp = False
            udtMasterAccGrp.UnderGrp = CreateMasterAuto(P_RS.Fields("ParentGrp").Value, BusyMasterTypeEnum.AccountGroups)
        End If

        ' The message returned by the save call is logged unchanged; SaveLog records an empty
        ' message as "Blank".
        LastMsg = C_MC.SetAccountGrpMaster(udtMasterAccGrp, DollarUserName)
        SaveLog("Account Group", udtMasterAccGrp.Name, LastMsg)

    End Sub

    ''' <summary>
    ''' Saves a master that carries only a name and a type, used for banks and transports. Name and
    ''' print name both take GeneralName, the alias is left empty, and MasterName is only the label
    ''' written to the log.
    ''' </summary>
    Public Sub AddGeneralMaster(ByVal GeneralName As String, ByVal GeneralMasterType As Integer, ByVal MasterName As String)
        Dim LastMsg As String
        Dim udtMasterGeneral As New udtMasterGeneral
        If ModifyExistingMaster Then
            udtMasterGeneral.MasterCode = DollarMasterName2Code(GeneralName, GeneralMasterType)
        End If
        If udtMasterGeneral.MasterCode > 0 And udtMasterGeneral.MasterCode < 5000 Then Exit Sub

        Dim lastCode As Long
        If ModifyExistingMaster = False Then
            lastCode = DollarMasterName2Code(GeneralName, GeneralMasterType)

            If lastCode > 0 And lastCode < 5000 Then
                Exit Sub
            End If

        End If

        udtMasterGeneral.Name = GeneralName
        udtMasterGeneral.PrintName = GeneralName
        udtMasterGeneral.AliasName = ""
        udtMasterGeneral.MasterType = GeneralMasterType

        LastMsg = C_MC.SetGeneralMaster(udtMasterGeneral, DollarUserName)
        SaveLog(MasterName, udtMasterGeneral.Name, LastMsg)
    End Sub

    ''' <summary>
    ''' Copies an item unit with the same existence checks as AddAccountGroup. Each column is copied
    ''' only when it is not DBNull, so a null column leaves the structure's default instead of
    ''' raising a conversion error on assignment.
    ''' </summary>
    Public Sub AddItemUnit(ByVal P_RS As ADODB.Recordset)
        Dim LastMsg As String
        Dim udtMasterUnit As New udtMasterUnit
        If ModifyExistingMaster Then
            udtMasterUnit.MasterCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)

        End If
        If udtMasterUnit.MasterCode > 0 And udtMasterUnit.MasterCode < 5000 Then Exit Sub

        Dim lastCode As Long
        If ModifyExistingMaster = False Then
            lastCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)

            If lastCode > 0 And lastCode < 5000 Then
                Exit Sub
            End If

        End If

        If Not IsDBNull(P_RS.Fields("Name").Value) Then udtMasterUnit.Name = P_RS.Fields("Name").Value
        If Not IsDBNull(P_RS.Fields("PrintName").Value) Then udtMasterUnit.PrintName = P_RS.Fields("PrintName").Value
        If Not IsDBNull(P_RS.Fields("Alias").Value) Then udtMasterUnit.AliasName = P_RS.Fields("Alias").Value
        If Not IsDBNull(P_RS.Fields("C2").Value) Then udtMasterUnit.GSTEReturn = P_RS.Fields("C2").Value
        If Not IsDBNull(P_RS.Fields("C3").Value) Then udtMasterUnit.EWayBill = P_RS.Fields("C3").Value
        If Not IsDBNull(P_RS.Fields("C4").Value) Then udtMasterUnit.EInvoice = P_RS.Fields("C4").Value
        LastMsg = C_MC.SetUnitMaster(udtMasterUnit, DollarUserName)
        SaveLog("Item Unit", udtMasterUnit.Name, LastMsg)

    End Sub


    ''' <summary>
    ''' Copies a bill of material. The produced item, its unit and the default generate and consume
    ''' material centres are created first from CM1 to CM4. Raw material rows and by-product rows
    ''' are then read from MasterSupport by I1 (2 and 3), and each line's item and unit are also
    ''' created through CreateMasterAuto. No error handler is set here, so any error leaves the
    ''' routine unsaved and unlogged, and through CreateMasterAuto it ends as a 0 result.
    ''' </summary>
    Public Sub AddBomMaster(ByVal P_RS As ADODB.Recordset)
        Dim Lastmsg As String
        Dim udtMasterBOM As New udtMasterBOM
        If ModifyExistingMaster Then
            udtMasterBOM.MasterCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)
        End If
        If udtMasterBOM.MasterCode > 0 And udtMasterBOM.MasterCode < 5000 Then Exit Sub

        Dim lastCode As Long
        If ModifyExistingMaster = False Then
            lastCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)

            If lastCode > 0 And lastCode < 5000 Then
                Exit Sub
            End If

        End If

        udtMasterBOM.Name = P_RS.Fields("Name").Value
        udtMasterBOM.AliasName = P_RS.Fields("Alias").Value

        udtMasterBOM.BOMParam1 = ""
        udtMasterBOM.BOMParam2 = ""
        udtMasterBOM.BOMParam3 = ""
        udtMasterBOM.BOMParam4 = ""
        udtMasterBOM.BOMParam5 = ""

        udtMasterBOM.ItemProduce = CreateMasterAuto(P_RS.Fields("CM1").Value, BusyMasterTypeEnum.Items)
        udtMasterBOM.Unit = CreateMasterAuto(P_RS.Fields("CM2").Value, BusyMasterTypeEnum.ItemUnits)
        udtMasterBOM.DefaultMCGenerate = CreateMasterAuto(P_RS.Fields("CM3").Value, BusyMasterTypeEnum.CostCenters)
        ' A material centre that cannot be resolved falls back to the fixed code 201, for the
        ' generate centre and the consume centre alike.
        If udtMasterBOM.DefaultMCGenerate = 0 Then
            udtMasterBOM.DefaultMCGenerate = 201
        End If
        udtMasterBOM.DefaultMCConsume = CreateMasterAuto(P_RS.Fields("CM4").Value, BusyMasterTypeEnum.CostCenters)
        If udtMasterBOM.DefaultMCConsume = 0 Then
            udtMasterBOM.DefaultMCConsume = 201
        End If
        udtMasterBOM.Qty = P_RS.Fields("D1").Value
        ' MarkupStructure, CompoundMarkup, the enable flags and ProcessMaster are fixed values
        ' here and are not read from the source row.
        udtMasterBOM.MarkupStructure = 530
        udtMasterBOM.CompoundMarkup = "0+0+0+0+0"
        udtMasterBOM.EnableParameter = False
        udtMasterBOM.EnableMCGenerate = True
        udtMasterBOM.EnableMCConsume = True

        udtMasterBOM.ProcessMaster = 1443


        Dim RS As New ADODB.Recordset
        Dim i As Integer


        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Rows are ordered by I2 so that SrNo follows the source sequence: the first row gets SrNo
        ' 1, the second gets 2, and so on.
        RS.Open("Select   * From  MasterSupport  Where MasterCode=" & P_RS.Fields("Code").Value & " and I1=2  Order By I2", BusyConn, adOpenDynamic, adLockBatchOptimistic)
        ' With no raw rows the loop is skipped, and the recordset, still open, is closed at
        ' ByProductBOM.
        If RS.RecordCount = 0 Then
            GoTo ByProductBOM
        End If
        Do While RS.EOF = False
            ' The array is grown to i + 1 before row i is filled, so it always keeps one spare
            ' trailing element: three rows give indices 0 to 3, with 0 to 2 filled.
            ReDim Preserve udtMasterBOM.udtMasterBOMRawConsumedDetails(i + 1)
            udtMasterBOM.udtMasterBOMRawConsumedDetails(i).SrNo = i + 1
            udtMasterBOM.udtMasterBOMRawConsumedDetails(i).Type = 1
            udtMasterBOM.udtMasterBOMRawConsumedDetails(i).MasterCode = CreateMasterAuto(RS.Fields("CM1").Value, BusyMasterTypeEnum.Items)
            udtMasterBOM.udtMasterBOMRawConsumedDetails(i).Qty = RS.Fields("D1").Value
            udtMasterBOM.udtMasterBOMRawConsumedDetails(i).Unit = CreateMasterAuto(RS.Fields("CM2").Value, BusyMasterTypeEnum.ItemUnits)
            udtMasterBOM.udtMasterBOMRawConsumedDetails(i).YesNo = False
            udtMasterBOM.udtMasterBOMRawConsumedDetails(i).SubBom = 0
            udtMasterBOM.udtMasterBOMRawConsumedDetails(i).ParamYesNo = 0
            udtMasterBOM.udtMasterBOMRawConsumedDetails(i).Param1 = ""
            udtMasterBOM.udtMasterBOMRawConsumedDetails(i).Param2 = ""
            udtMasterBOM.udtMasterBOMRawConsumedDetails(i).Param3 = ""
            udtMasterBOM.udtMasterBOMRawConsumedDetails(i).Param4 = ""
            udtMasterBOM.udtMasterBOMRawConsumedDetails(i).Param5 = ""
            udtMasterBOM.udtMasterBOMRawConsumedDetails(i).BomType = 0
            udtMasterBOM.udtMasterBOMRawConsumedDetails(i).Param1 = ""
            udtMasterBOM.udtMasterBOMRawConsumedDetails(i).Param2 = ""
            udtMasterBOM.udtMasterBOMRawConsumedDetails(i).Param3 = ""
            udtMasterBOM.udtMasterBOMRawConsumedDetails(i).Param4 = ""
            udtMasterBOM.udtMasterBOMRawConsumedDetails(i).Param5 = ""

            udtMasterBOM.udtMasterBOMRawConsumedDetails(i).WastageQty = 0
            udtMasterBOM.udtMasterBOMRawConsumedDetails(i).WastageUnit = 0
            i = i + 1
            RS.MoveNext()
        Loop

ByProductBOM:
        ' ADO refuses to Open a recordset that is already open, so the same object is closed
        ' before the by-product query reuses it.
        If RS.State = ObjectStateEnum.adStateOpen Then RS.Close()
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RS.Open("Select   * From  MasterSupport  Where MasterCode=" & P_RS.Fields("Code").Value & " and I1=3  Order By I2", BusyConn, adOpenDynamic, adLockBatchOptimistic)

        If RS.RecordCount = 0 Then
            GoTo SaveCompoundRaw
        End If
        ' Restarted so that by-product indexing begins at 0 and SrNo at 1, independent of how many
        ' raw rows were read.
        i = 0
        Do While RS.EOF = False
            ReDim Preserve udtMasterBOM.udtMasterBOMByProductDetails(i + 1)
            udtMasterBOM.udtMasterBOMByProductDetails(i).SrNo = i + 1
            udtMasterBOM.udtMasterBOMByProductDetails(i).Type = 2
            udtMasterBOM.udtMasterBOMByProductDetails(i).MasterCode = CreateMasterAuto(RS.Fields("CM1").Value, BusyMasterTypeEnum.Items)
            udtMasterBOM.udtMasterBOMByProductDetails(i).Qty = RS.Fields("D1").Value
            udtMasterBOM.udtMasterBOMByProductDetails(i).Unit = CreateMasterAuto(RS.Fields("CM2").Value, BusyMasterTypeEnum.ItemUnits)
            udtMasterBOM.udtMasterBOMByProductDetails(i).YesNo = False
            udtMasterBOM.udtMasterBOMByProductDetails(i).SubBom = 0
            udtMasterBOM.udtMasterBOMByProductDetails(i).ParamYesNo = 0
            udtMasterBOM.udtMasterBOMByProductDetails(i).Param1 = ""
            udtMasterBOM.udtMasterBOMByProductDetails(i).Param2 = ""
            udtMasterBOM.udtMasterBOMByProductDetails(i).Param3 = ""
            udtMasterBOM.udtMasterBOMByProductDetails(i).Param4 = ""
            udtMasterBOM.udtMasterBOMByProductDetails(i).Param5 = ""
            udtMasterBOM.udtMasterBOMByProductDetails(i).BomType = 0
            udtMasterBOM.udtMasterBOMByProductDetails(i).Param1 = ""
            udtMasterBOM.udtMasterBOMByProductDetails(i).Param2 = ""
            udtMasterBOM.udtMasterBOMByProductDetails(i).Param3 = ""
            udtMasterBOM.udtMasterBOMByProductDetails(i).Param4 = ""
            udtMasterBOM.udtMasterBOMByProductDetails(i).Param5 = ""

            udtMasterBOM.udtMasterBOMByProductDetails(i).WastageQty = 0
            udtMasterBOM.udtMasterBOMByProductDetails(i).WastageUnit = 0
            i = i + 1
            RS.MoveNext()
        Loop
SaveCompoundRaw:

        ' The bill sundry list is given one default element and is never filled from the source.
        ReDim Preserve udtMasterBOM.udtMasterBOMBillSundryDetails(0)

        Lastmsg = C_MC.SetBomMaster(udtMasterBOM, DollarUserName)
        SaveLog("Bill of Material", udtMasterBOM.Name, Lastmsg)
    End Sub

    ''' <summary>
    ''' Converts a field value to String, mapping DBNull to an empty string so that nullable text
    ''' columns can be assigned to string members. Other values are converted by the implicit
    ''' assignment to the return value.
    ''' </summary>
    Private Function GetStr(ByVal P_Str As Object) As String
        On Error Resume Next
        If IsDBNull(P_Str) Then
            GetStr = ""
            Exit Function
        End If
        GetStr = P_Str
    End Function

    ''' <summary>
    ''' Appends a timestamped marker line to MasterSavingLog.txt in the application folder; the file
    ''' is opened in append mode and closed after each line. Errors such as a locked file are
    ''' ignored, so logging never stops an import.
    ''' </summary>
    Private Sub SaveMasterLogFile(ByVal P_Text As Object)
        On Error Resume Next
        Dim sw As StreamWriter
        sw = My.Computer.FileSystem.OpenTextFileWriter(My.Application.Info.DirectoryPath & "\" & "MasterSavingLog.txt", True)
        sw.WriteLine(Now & "             " & P_Text)

        sw.Close()

    End Sub


    ''' <summary>
    ''' Maps a price list number to its display name by subtracting 100: 101 gives "Price List 1"
    ''' and 126 gives "Price List 26". Any other value matches no branch, and the function returns
    ''' its default, Nothing.
    ''' </summary>
    Private Function PriceListName(ByVal P_Val As Long) As String
        If P_Val = 101 Then
            PriceListName = "Price List 1"

        ElseIf P_Val = 102 Then
            PriceListName = "Price List 2"

        ElseIf P_Val = 103 Then
            PriceListName = "Price List 3"

        ElseIf P_Val = 104 Then
            PriceListName = "Price List 4"

        ElseIf P_Val = 105 Then
            PriceListName = "Price List 5"

        ElseIf P_Val = 106 Then
            PriceListName = "Price List 6"

        ElseIf P_Val = 107 Then
            PriceListName = "Price List 7"

        ElseIf P_Val = 108 Then
            PriceListName = "Price List 8"

        ElseIf P_Val = 109 Then
            PriceListName = "Price List 9"

        ElseIf P_Val = 110 Then
            PriceListName = "Price List 10"

        ElseIf P_Val = 111 Then
            PriceListName = "Price List 11"

        ElseIf P_Val = 112 Then
            PriceListName = "Price List 12"

        ElseIf P_Val = 113 Then
            PriceListName = "Price List 13"

        ElseIf P_Val = 114 Then
            PriceListName = "Price List 14"

        ElseIf P_Val = 115 Then
            PriceListName = "Price List 15"

        ElseIf P_Val = 116 Then
            PriceListName = "Price List 16"

        ElseIf P_Val = 117 Then
            PriceListName = "Price List 17"

        ElseIf P_Val = 118 Then
            PriceListName = "Price List 18"

        ElseIf P_Val = 119 Then
            PriceListName = "Price List 19"

        ElseIf P_Val = 120 Then
            PriceListName = "Price List 20"

        ElseIf P_Val = 121 Then
            PriceListName = "Price List 21"

        ElseIf P_Val = 122 Then
            PriceListName = "Price List 22"

        ElseIf P_Val = 123 Then
            PriceListName = "Price List 23"

        ElseIf P_Val = 124 Then
            PriceListName = "Price List 24"

        ElseIf P_Val = 125 Then
            PriceListName = "Price List 25"

        ElseIf P_Val = 126 Then
            PriceListName = "Price List 26"

        End If
    End Function


    ''' <summary>
    ''' Copies an item with its prices, discount and markup structures, stock levels per material
    ''' centre and multi-price rows. When openings are imported, it also copies opening stock split
    ''' by material centre, with batch, serial number, parameter and MRP-wise details. Apart from
    ''' the 1-to-4999 exits, every path ends at SaveItemMaster, which logs the outcome; paths that
    ''' jump there before CreateNewMaster skip the save, so CreateMasterAuto then returns 0.
    ''' </summary>
    Public Sub AddItemMaster(ByVal P_RS As ADODB.Recordset)
        SaveMasterLogFile("Start")

        Dim RS1 As New ADODB.Recordset
        Dim udtMasterItem As New udtMasterItem
        Dim RSPL As New ADODB.Recordset
        ' Set before the checks so that the log written at SaveItemMaster names the item even when
        ' the routine jumps there early.
        udtMasterItem.Name = P_RS.Fields("Name").Value

        ' A separate MasterConfig instance, used only for the parameter group lookups in the
        ' opening stock loop.
        Dim MC As MasterConfig
        MC = New MasterConfig

        Dim LastMsg As String
        Dim LastCode As Long, i As Integer
        Dim Category As Object, RSC As ADODB.Recordset

        If ModifyExistingMaster Then
            udtMasterItem.MasterCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)
        End If
        ' Same rule as the other Add routines: a match from 1 to 4999 ends the routine silently.
        If udtMasterItem.MasterCode > 0 And udtMasterItem.MasterCode < 5000 Then Exit Sub
        ' With ImportNewMasterOnly set, any other existing match is reported and skipped. The jump
        ' bypasses every query, so only the log entry is written.
        If udtMasterItem.MasterCode > 0 And ImportNewMasterOnly Then
            LastMsg = "Master Already Exist   !"
            GoTo SaveItemMaster
        End If

        If ModifyExistingMaster = False Then
            LastCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)
            If LastCode > 0 And LastCode < 5000 Then
                Exit Sub
            End If

            If LastCode > 0 And ImportNewMasterOnly Then
                LastMsg = "Master Already Exist   !"
                GoTo SaveItemMaster
            End If
        End If


        ' The Folio1 rows hold the opening figures read below. RSPL is later closed and reused for
        ' several MasterSupport queries, and it is closed for good at SaveItemMaster.
        RSPL.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RSPL.Open("Select * From Folio1  Where MasterCode=" & P_RS.Fields("Code").Value, BusyConn, adOpenDynamic, adLockBatchOptimistic)

        ' When openings are not imported and the item exists, the stored item is loaded first, so
        ' members that the code below does not assign keep their saved values. When openings are
        ' imported, the item starts from an empty structure.
        If ImportMasterOpening = False Then
            If udtMasterItem.MasterCode > 0 Then
                SaveMasterLogFile("Start Modify Master")
                udtMasterItem = C_MC.LoadItemMaster(udtMasterItem.MasterCode, "0", False, 0, 9, Date.MinValue, 0, "")
                SaveMasterLogFile("Complete Modify Master")

            End If

        End If

        udtMasterItem.External = True
        udtMasterItem.Name = P_RS.Fields("Name").Value

        udtMasterItem.PrintName = P_RS.Fields("PrintName").Value
        udtMasterItem.AliasName = P_RS.Fields("Alias").Value


        ' The address record supplies the four description lines and ten optional fields through
        ' GetStr, so null columns become empty strings. With no record, these members keep their
        ' loaded or default values.
        RS1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RS1.Open("Select * From MasterAddressInfo  Where MasterCode=" & P_RS.Fields("Code").Value, BusyConn, adOpenDynamic, adLockBatchOptimistic)
        If RS1.RecordCount > 0 Then
            udtMasterItem.ItmDesc1 = GetStr(RS1.Fields("Address1").Value)
            udtMasterItem.ItmDesc2 = GetStr(RS1.Fields("Address2").Value)
            udtMasterItem.ItmDesc3 = GetStr(RS1.Fields("Address3").Value)
            udtMasterItem.ItmDesc4 = GetStr(RS1.Fields("Address4").Value)
            udtMasterItem.OptFld1 = GetStr(RS1.Fields("OF1").Value)
            udtMasterItem.OptFld2 = GetStr(RS1.Fields("OF2").Value)
            udtMasterItem.OptFld3 = GetStr(RS1.Fields("OF3").Value)
            udtMasterItem.OptFld4 = GetStr(RS1.Fields("OF4").Value)
            udtMasterItem.OptFld5 = GetStr(RS1.Fields("OF5").Value)
            udtMasterItem.OptFld6 = GetStr(RS1.Fields("OF6").Value)
            udtMasterItem.OptFld7 = GetStr(RS1.Fields("OF7").Value)
            udtMasterItem.OptFld8 = GetStr(RS1.Fields("OF8").Value)
            udtMasterItem.OptFld9 = GetStr(RS1.Fields("OF9").Value)
            udtMasterItem.OptFld10 = GetStr(RS1.Fields("OF10").Value)

        End If
        RS1.Close()


        ' The group and units are resolved here, before the save checks at CreateNewMaster, which
        ' abandon the item when the group or the main unit ends up zero.
        udtMasterItem.UnderGrp = CreateMasterAuto(P_RS.Fields("ParentGrp").Value, BusyMasterTypeEnum.ItemGroups)

        udtMasterItem.MainUnit = CreateMasterAuto(P_RS.Fields("CM1").Value, BusyMasterTypeEnum.ItemUnits)
        udtMasterItem.AltUnit = CreateMasterAuto(P_RS.Fields("CM2").Value, BusyMasterTypeEnum.ItemUnits)
        ' SubUnit is not read from the source; it repeats the alternate unit, just as SubOpnBal
        ' repeats AltOpnBal and the sub quantities below repeat the alternate ones.
        udtMasterItem.SubUnit = udtMasterItem.AltUnit
        udtMasterItem.TaxCategory = CreateMasterAuto(P_RS.Fields("CM8").Value, BusyMasterTypeEnum.Tax_Rule)
        ' If the source tax category cannot be resolved, the target's "<<---None--->>" category is
        ' used. Only if that is missing too is the item abandoned with a message and no save.
        If udtMasterItem.TaxCategory = 0 Then udtMasterItem.TaxCategory = C_MS.MasterName2Code("<<---None--->>", enm_Masters.TaxCategory, 0)
        If udtMasterItem.TaxCategory = 0 Then
            LastMsg = "Item Tax Category Not Found  !"
            GoTo SaveItemMaster
        End If

        ' The vendor flag follows whether a vendor account code was obtained: any positive code
        ' sets SpcDefVenderYesNo, and zero clears it.
        udtMasterItem.VenderName = CreateMasterAuto(P_RS.Fields("CM9").Value, BusyMasterTypeEnum.Accounts)
        If Val(udtMasterItem.VenderName) > 0 Then
            udtMasterItem.SpcDefVenderYesNo = True
        Else
            udtMasterItem.SpcDefVenderYesNo = False
        End If

        udtMasterItem.SalesAccName = CreateMasterAuto(P_RS.Fields("CM3").Value, BusyMasterTypeEnum.Accounts)
        ' SpcSalesAccYesNo comes from B31 but is forced True whenever B36 sets SpcSalesAcc. The
        ' purchase pair below follows the same rule with B35 and B37.
        udtMasterItem.SpcSalesAccYesNo = P_RS.Fields("B31").Value
        udtMasterItem.SpcSalesAcc = P_RS.Fields("B36").Value
        If udtMasterItem.SpcSalesAcc Then udtMasterItem.SpcSalesAccYesNo = True

        udtMasterItem.PurAccName = CreateMasterAuto(P_RS.Fields("CM4").Value, BusyMasterTypeEnum.Accounts)
        udtMasterItem.SpcPurcAccYesNo = P_RS.Fields("B35").Value
        udtMasterItem.SpcPurcAcc = P_RS.Fields("B37").Value
        If udtMasterItem.SpcPurcAcc Then udtMasterItem.SpcPurcAccYesNo = True


        ' Only the first Folio1 row is read: D1 gives the opening stock value, D3 the main
        ' quantity and D2 the alternate quantity.
        If ImportMasterOpening Then
            If RSPL.RecordCount > 0 Then
                udtMasterItem.MainOpnStkValue = RSPL.Fields("D1").Value
                udtMasterItem.MainOpnBal = RSPL.Fields("D3").Value
                udtMasterItem.AltOpnBal = RSPL.Fields("D2").Value
                udtMasterItem.MainOpnStkValue = RSPL.Fields("D1").Value
                udtMasterItem.SubOpnBal = udtMasterItem.AltOpnBal

            End If
        End If
        ' When I9 is 1, D1 is used directly as the conversion factor. Otherwise its reciprocal is
        ' taken, formatted to three decimals, and AltConType is set to 1; for example, D1 of 8
        ' gives a factor of 0.125.
        If P_RS.Fields("I9").Value = 1 Then
            udtMasterItem.AltConFact = P_RS.Fields("D1").Value
        Else

            udtMasterItem.AltConFact = FormatCurrency((1 / P_RS.Fields("D1").Value), 3)
            udtMasterItem.AltConType = 1
        End If

        udtMasterItem.MainMRPPrice = P_RS.Fields("D2").Value
        udtMasterItem.MainSalePrice = P_RS.Fields("D3").Value
        udtMasterItem.MainPurPrice = P_RS.Fields("D4").Value
        udtMasterItem.MainSelfPrice = P_RS.Fields("D9").Value
        udtMasterItem.MainMinPrice = P_RS.Fields("D10").Value
        udtMasterItem.SaleDisount = P_RS.Fields("D16").Value
        udtMasterItem.PurDiscount = P_RS.Fields("D17").Value
        udtMasterItem.HSNCodeGST = GetStr(P_RS.Fields("HSNCode").Value)


        udtMasterItem.AltSalePrice = P_RS.Fields("D21").Value
        udtMasterItem.AltPurPrice = P_RS.Fields("D22").Value
        udtMasterItem.AltMinPrice = P_RS.Fields("D23").Value
        ' The alternate MRP is not read separately; it copies the main MRP taken from D2.
        udtMasterItem.AltMRPPrice = udtMasterItem.MainMRPPrice

        udtMasterItem.TaxInclusiveSale = P_RS.Fields("B5").Value
        udtMasterItem.TaxInclusivePur = P_RS.Fields("B4").Value

        udtMasterItem.SpcSalesMarkStru = P_RS.Fields("B14").Value
        udtMasterItem.SpcPurMarkStru = P_RS.Fields("B15").Value

        udtMasterItem.SpcSalesDisStru = P_RS.Fields("B16").Value
        udtMasterItem.SpcPurDisStru = P_RS.Fields("B17").Value

        ' B21 is inverted: True in the source means stock is not maintained.
        If P_RS.Fields("B21").Value = True Then
            udtMasterItem.MaintainStk = False
        Else
            udtMasterItem.MaintainStk = True
        End If

        If RSPL.State = ObjectStateEnum.adStateOpen Then RSPL.Close()
        RSPL = New ADODB.Recordset
        RSPL.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' MasterSupport rows with I1 of 501 and 601 name the sale and purchase special discount
        ' structures. Their CM1 codes are translated to names and looked up under master type 30,
        ' and when no row exists the member keeps its loaded or default value. Rows 701 and 801
        ' below do the same for markup structures under type 31.
        RSPL.Open("Select  CM1   From MasterSupport Where  I1=" & 501 & " and MasterCode=" & P_RS.Fields("Code").Value, BusyConn, adOpenDynamic, adLockBatchOptimistic)
        If RSPL.RecordCount > 0 Then
            udtMasterItem.SaleSpcDiscount = C_MS.MasterName2Code(BusyMasterCode2Name(RSPL.Fields("CM1").Value), 30, 0)

        End If
        ' Closed before reopening, because ADO will not Open a recordset that is already open.
        If RSPL.State = ObjectStateEnum.adStateOpen Then RSPL.Close()
        RSPL.Open("Select  CM1   From MasterSupport Where  I1=" & 601 & " and MasterCode=" & P_RS.Fields("Code").Value, BusyConn, adOpenDynamic, adLockBatchOptimistic)
        If RSPL.RecordCount > 0 Then
            udtMasterItem.PurSpcDiscount = C_MS.MasterName2Code(BusyMasterCode2Name(RSPL.Fields("CM1").Value), 30, 0)
        End If
        udtMasterItem.BatchWise = P_RS.Fields("B2").Value
        udtMasterItem.ParameterDet = P_RS.Fields("B25").Value
        udtMasterItem.SerialNoWise = P_RS.Fields("B22").Value


        ' The compound discount strings come from C3 and C4, and an empty string falls back to the
        ' numeric discount: C3 null with D16 of 5 gives "5".
        udtMasterItem.SaleCompDis = GetStr(P_RS.Fields("C3").Value)
        udtMasterItem.PurCompDis = GetStr(P_RS.Fields("C4").Value)
        If udtMasterItem.SaleCompDis = "" Then udtMasterItem.SaleCompDis = P_RS.Fields("D16").Value
        If udtMasterItem.PurCompDis = "" Then udtMasterItem.PurCompDis = P_RS.Fields("D17").Value

        udtMasterItem.SaleCompMarkup = GetStr(P_RS.Fields("C5").Value)
        udtMasterItem.PurCompMarkup = GetStr(P_RS.Fields("C6").Value)
        ' The markups fall back to D11 for sale and D17 for purchase when C5 or C6 is empty.
        If udtMasterItem.SaleCompMarkup = "" Then udtMasterItem.SaleCompMarkup = P_RS.Fields("D11").Value
        If udtMasterItem.PurCompMarkup = "" Then udtMasterItem.PurCompMarkup = P_RS.Fields("D17").Value


        If RSPL.State = ObjectStateEnum.adStateOpen Then RSPL.Close()
        RSPL.Open("Select  CM1   From MasterSupport Where  I1=" & 701 & " and MasterCode=" & P_RS.Fields("Code").Value, BusyConn, adOpenDynamic, adLockBatchOptimistic)
        If RSPL.RecordCount > 0 Then
            udtMasterItem.SaleSpcMarkup = C_MS.MasterName2Code(BusyMasterCode2Name(RSPL.Fields("CM1").Value), 31, 0)

        End If
        If RSPL.State = ObjectStateEnum.adStateOpen Then RSPL.Close()
        RSPL.Open("Select  CM1   From MasterSupport Where  I1=" & 801 & " and MasterCode=" & P_RS.Fields("Code").Value, BusyConn, adOpenDynamic, adLockBatchOptimistic)
        If RSPL.RecordCount > 0 Then
            udtMasterItem.PurSpcMarkup = C_MS.MasterName2Code(BusyMasterCode2Name(RSPL.Fields("CM1").Value), 31, 0)
        End If

        ' Source I7 values 0, 1 and 2 map to 0, 1 and 3, and any other value leaves SalePriceAppON
        ' unchanged. I8 maps the same way for purchase.
        If P_RS.Fields("I7").Value = 0 Then
            udtMasterItem.SalePriceAppON = 0
        ElseIf P_RS.Fields("I7").Value = 1 Then

            udtMasterItem.SalePriceAppON = 1
        ElseIf P_RS.Fields("I7").Value = 2 Then

            udtMasterItem.SalePriceAppON = 3
        End If

        If P_RS.Fields("I8").Value = 0 Then
            udtMasterItem.PurPriceAppON = 0
        ElseIf P_RS.Fields("I8").Value = 1 Then
            udtMasterItem.PurPriceAppON = 1
        ElseIf P_RS.Fields("I8").Value = 2 Then
            udtMasterItem.PurPriceAppON = 3
        End If


        If RSPL.State = ObjectStateEnum.adStateOpen Then RSPL.Close()
        RSPL = New ADODB.Recordset
        RSPL.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Rows of MasterType 6 with I1 above 900 carry minimum, maximum and reorder levels, in
        ' quantity and in days, for each material centre. The array is sized to the row count plus
        ' one, so one trailing element stays empty, and SetCritical is set only when rows exist.
        RSPL.Open("Select Cm1,D1,D2,D3,I2,I3,I4,* From MasterSupport Where MasterType=6 and I1>900 and MasterCode=" & P_RS.Fields("Code").Value, BusyConn, adOpenDynamic, adLockBatchOptimistic)
        If RSPL.RecordCount > 0 Then

            ReDim udtMasterItem.udtMasterItemCriticalInfo(0 To RSPL.RecordCount)
            udtMasterItem.SetCritical = True
            Do While RSPL.EOF = False
                udtMasterItem.udtMasterItemCriticalInfo(i).SrNo = i + 1
                udtMasterItem.udtMasterItemCriticalInfo(i).MCCode = CreateMasterAuto(RSPL.Fields("CM1").Value, BusyMasterTypeEnum.CostCenters)
                udtMasterItem.udtMasterItemCriticalInfo(i).MinQty = RSPL.Fields("D1").Value
                udtMasterItem.udtMasterItemCriticalInfo(i).MaxQty = RSPL.Fields("D2").Value
                udtMasterItem.udtMasterItemCriticalInfo(i).ReOrdQty = RSPL.Fields("D3").Value

                udtMasterItem.udtMasterItemCriticalInfo(i).MinDays = RSPL.Fields("I2").Value
                udtMasterItem.udtMasterItemCriticalInfo(i).MaxDays = RSPL.Fields("I3").Value
                udtMasterItem.udtMasterItemCriticalInfo(i).ReOrdDays = RSPL.Fields("I4").Value
                RSPL.MoveNext()
                i = i + 1
            Loop

        End If

        ' Category numbers the kept price rows from 1 upward and is stored as their GrdID.
        Category = 1

        RSC = New ADODB.Recordset
        RSC.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' A PricingMode of 4 in the configuration turns on multi-price for sales, and a
        ' PricingModeForPurc of 4 does so for purchases. With no config row, both flags keep their
        ' loaded or default values.
        RSC.Open("select PricingMode,PricingModeForPurc from Config where Rectype = 5 and Type = 0 ", BusyConn, adOpenDynamic, adLockBatchOptimistic)
        If RSC.RecordCount > 0 Then
            If RSC.Fields("PricingMode").Value = 4 Then
                udtMasterItem.MultiPriceSale = True
            Else
                udtMasterItem.MultiPriceSale = False
            End If
            If RSC.Fields("PricingModeForPurc").Value = 4 Then
                udtMasterItem.MultiPricePur = True
            Else
                udtMasterItem.MultiPricePur = False
            End If

        End If
        RSC.Close()
        RSC = New ADODB.Recordset
        RSC.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Every MasterSupport row of the item is read in I2, I1 order, but only rows whose I2 is
        ' below 125 become price entries. For I2 values 1, 1 and 200, two entries are kept with
        ' GrdID 1 and 2, and the array keeps spare trailing elements.
        RSC.Open("select * from MasterSupport  where Mastercode = " & P_RS.Fields("Code").Value & " Order by I2,I1 " _
       , BusyConn, adOpenDynamic, adLockBatchOptimistic)
        If RSC.RecordCount > 0 Then
            ReDim udtMasterItem.udtMasterItemMultiPriceList(0 To RSC.RecordCount)
            i = 0
            Do Until RSC.EOF
                If RSC.Fields("I2").Value < 125 Then
                    udtMasterItem.udtMasterItemMultiPriceList(i).MasterCode = RSC.Fields("Mastercode").Value
                    udtMasterItem.udtMasterItemMultiPriceList(i).GrdID = Category
                    udtMasterItem.udtMasterItemMultiPriceList(i).AppDate = RSC.Fields("Date").Value
                    udtMasterItem.udtMasterItemMultiPriceList(i).CompDis = RSC.Fields("D2").Value
                    udtMasterItem.udtMasterItemMultiPriceList(i).CompMark = ""
                    udtMasterItem.udtMasterItemMultiPriceList(i).MRP = RSC.Fields("D3").Value
                    udtMasterItem.udtMasterItemMultiPriceList(i).Notional = ""
                    udtMasterItem.udtMasterItemMultiPriceList(i).Price = RSC.Fields("D1").Value
                    ' PriceListCode receives the display name from PriceListName, so only I1
                    ' values from 101 to 126 produce a name.
                    udtMasterItem.udtMasterItemMultiPriceList(i).PriceListCode = PriceListName(RSC.Fields("I1").Value)
                    udtMasterItem.udtMasterItemMultiPriceList(i).SalePurType = RSC.Fields("I2").Value

                    Category = Category + 1
                    i = i + 1
                End If

                RSC.MoveNext()
            Loop
        End If
        RSC.Close()


        ' Opening detail is built only when there is an opening quantity or value, the item keeps
        ' stock, and openings are imported. Otherwise control goes straight to the save checks.
        If udtMasterItem.MainOpnBal = 0 And udtMasterItem.MainOpnStkValue = 0 Then
        Else
            If udtMasterItem.MaintainStk = False Then GoTo CreateNewMaster
            If ImportMasterOpening = False Then GoTo CreateNewMaster
            Dim RSDetail As New ADODB.Recordset
            Dim RSMC As New ADODB.Recordset

            ReDim udtMasterItem.OpnItm(0 To RSPL.RecordCount)
            RSDetail.CursorLocation = ADODB.CursorLocationEnum.adUseClient

            RSDetail.Open("Select * From Tran4 Where MasterCode1=" & P_RS.Fields("Code").Value & " Order By SrNo ", BusyConn, adOpenDynamic, adLockBatchOptimistic)


            ' The array is re-sized to exactly one element per Tran4 row of the item; with no rows
            ' it is empty and the loop does not run.
            ReDim udtMasterItem.OpnItm(0 To RSDetail.RecordCount - 1)

            i = 0
            ' Each Tran4 row is one material centre line, and the centre is created through
            ' CreateMasterAuto. A single bin entry at index MCW, which is always 0, takes the
            ' line's whole quantities and amount in the centre's default bin.
            Do Until RSDetail.EOF
                ' Declared with an initializer inside the loop, so both counters start again at 0
                ' for every material centre row.
                Dim MCW As Integer = 0
                Dim InvLow As Integer = 0
                udtMasterItem.OpnItm(i).SrNo = i + 1

                udtMasterItem.OpnItm(i).MC = CreateMasterAuto(RSDetail.Fields("MasterCode2").Value, BusyMasterTypeEnum.CostCenters)
                udtMasterItem.OpnItm(i).MainQty = RSDetail.Fields("D1").Value
                udtMasterItem.OpnItm(i).AltQty = RSDetail.Fields("D2").Value
                udtMasterItem.OpnItm(i).SubQty = RSDetail.Fields("D2").Value
                udtMasterItem.OpnItm(i).Amt = RSDetail.Fields("D3").Value
                ReDim udtMasterItem.OpnItm(i).udtItemBinRef(0)
                udtMasterItem.OpnItm(i).udtItemBinRef(MCW).SrNo = MCW

                udtMasterItem.OpnItm(i).udtItemBinRef(MCW).MCSrNo = MCW + 1
                udtMasterItem.OpnItm(i).udtItemBinRef(MCW).MCCode = udtMasterItem.OpnItm(i).MC
                udtMasterItem.OpnItm(i).udtItemBinRef(MCW).Bin = C_MS.MasterMC2BinDefCode(udtMasterItem.OpnItm(i).MC)
                udtMasterItem.OpnItm(i).udtItemBinRef(MCW).MainQty = udtMasterItem.OpnItm(i).MainQty
                udtMasterItem.OpnItm(i).udtItemBinRef(MCW).AltQty = udtMasterItem.OpnItm(i).AltQty
                udtMasterItem.OpnItm(i).udtItemBinRef(MCW).SubQty = udtMasterItem.OpnItm(i).SubQty
                udtMasterItem.OpnItm(i).udtItemBinRef(MCW).Amount = udtMasterItem.OpnItm(i).Amt
                udtMasterItem.OpnItm(i).udtItemBinRef(MCW).NetAmt = udtMasterItem.OpnItm(i).Amt

                ' Batches apply only to batch-wise items. They are read from Tran3 rows with
                ' rectype 2 and VchType 1 for this item and centre, and each one becomes a "New
                ' Batch" reference in the line's bin.
                If udtMasterItem.BatchWise = False Then GoTo SerialNoImport
                Dim RSBatch As New ADODB.Recordset
                If RSBatch.State = ObjectStateEnum.adStateOpen Then RSBatch.Close()
                RSBatch.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                RSBatch.Open("Select  *  From Tran3 Where rectype=2 and VchType=1  and MasterCode1=" & P_RS.Fields("Code").Value & "   and MasterCode2=" & RSDetail.Fields("MasterCode2").Value & "     Order By SrNo" _
                , BusyConn, adOpenDynamic, adLockBatchOptimistic)

                ' Sized to exactly the batch row count, with InvLow indexing from 0.
                ReDim udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(0 To RSBatch.RecordCount - 1)
                InvLow = 0
                Do Until RSBatch.EOF
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).VchNo = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).Vchcode = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).Vchtype = 0

                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).AltPrice = RSBatch.Fields("Balance2").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).AltQty = RSBatch.Fields("Value2").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).SubPrice = RSBatch.Fields("Balance2").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).SubQty = RSBatch.Fields("Value2").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).AutoNumber = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).BatchNo = GetStr(RSBatch.Fields("No").Value.ToString.Trim)

                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).BinCode = udtMasterItem.OpnItm(i).udtItemBinRef(MCW).Bin

                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).Dated = RSBatch.Fields("date").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).Discount = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).DrugLic1 = ""
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).DrugLic2 = ""
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).ExpDated = RSBatch.Fields("Duedate").Value


                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).ItemSrno = 1
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).MainQty = RSBatch.Fields("Value1").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).MainPrice = RSBatch.Fields("Balance2").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).ListPrice = RSBatch.Fields("Balance2").Value


                    ' The grid amount is main quantity times main price, rounded to three places:
                    ' Value1 of 10 and Balance2 of 2.5 give 25.000, which V1 and V3 then repeat.
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).GrdAmount = FormatNumber((udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).MainQty * udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).MainPrice), 3)

                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).ManufactureName = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).Markup = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).MasterCode1 = udtMasterItem.OpnItm(i).udtItemBinRef(MCW).MCCode

                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).MasterCode2 = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).Method = "New Batch"
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).MfgDated = RSBatch.Fields("Mfgdate").Value

                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).MRP = RSBatch.Fields("Balance3").Value

                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).SalePrice1 = RSBatch.Fields("Balance2").Value

                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).Narration = RSBatch.Fields("Narration").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).Srno = RSBatch.Fields("SrNo").Value

                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).SupplierName = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).V1 = udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).GrdAmount
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).V2 = udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).SalePrice1
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).V3 = udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).GrdAmount
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).V4 = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemBatchRef(InvLow).V5 = 0

                    InvLow = InvLow + 1
                    RSBatch.MoveNext()
                Loop
                RSBatch.Close()

SerialNoImport:
                ' Serial numbers apply only to serial-wise items. They come from ItemSerialNo rows
                ' for this item and centre, and each one is placed in the line's centre and
                ' default bin.
                If udtMasterItem.SerialNoWise = False Then GoTo ParameterImport

                ' New Serial No Import
                Dim RSSerial As New ADODB.Recordset

                If RSSerial.State = ObjectStateEnum.adStateOpen Then RSSerial.Close()
                RSSerial.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                RSSerial.Open("Select * From ItemSerialNo Where VchType=1 and ItemCode=" & P_RS.Fields("Code").Value & " and MCCode=" & RSDetail.Fields("MasterCode2").Value & "       ", BusyConn, adOpenDynamic, adLockBatchOptimistic)


                ReDim udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemSRNoRef(0 To RSSerial.RecordCount - 1)
                InvLow = 0
                Do Until RSSerial.EOF

                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemSRNoRef(InvLow).VchCode = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemSRNoRef(InvLow).VchType = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemSRNoRef(InvLow).VchNo = ""
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemSRNoRef(InvLow).Dated = RSSerial.Fields("date").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemSRNoRef(InvLow).ItemCode = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemSRNoRef(InvLow).MCCode = udtMasterItem.OpnItm(i).MC
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemSRNoRef(InvLow).BINCode = udtMasterItem.OpnItm(i).udtItemBinRef(MCW).Bin
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemSRNoRef(InvLow).GridSN = RSSerial.Fields("GridSN").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemSRNoRef(InvLow).AutoSrNo = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemSRNoRef(InvLow).MainPrice = RSSerial.Fields("D1").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemSRNoRef(InvLow).AltPrice = RSSerial.Fields("D2").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemSRNoRef(InvLow).SubPrice = RSSerial.Fields("D2").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemSRNoRef(InvLow).MRP = RSSerial.Fields("D3").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemSRNoRef(InvLow).MainAfterDiscount = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemSRNoRef(InvLow).MainAmount = RSSerial.Fields("D1").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemSRNoRef(InvLow).SerialNum = RSSerial.Fields("SerialNo").Value.ToString.Trim
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemSRNoRef(InvLow).MainUnit = RSSerial.Fields("Value1").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemSRNoRef(InvLow).AltUnit = RSSerial.Fields("Value2").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemSRNoRef(InvLow).SubUnit = RSSerial.Fields("Value2").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemSRNoRef(InvLow).v1 = RSSerial.Fields("D1").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItemSRNoRef(InvLow).v5 = RSSerial.Fields("D1").Value

                    InvLow = InvLow + 1
                    RSSerial.MoveNext()
                Loop
                RSSerial.Close()

ParameterImport:
                ' Parameter detail applies only when ParameterDet is set; its rows come from
                ' ItemParamDet for this item and centre, in SrNo order.
                If udtMasterItem.ParameterDet = False Then GoTo MultiMRPWise

                If RSMC.State = ObjectStateEnum.adStateOpen Then RSMC.Close()
                RSMC.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                RSMC.Open("Select * From ItemParamDet Where VchType=1 and ItemCode=" & P_RS.Fields("Code").Value & " and MCCode=" & RSDetail.Fields("MasterCode2").Value & " Order by SrNo", BusyConn, adOpenDynamic, adLockBatchOptimistic)

                ReDim udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(0 To RSMC.RecordCount - 1)

                InvLow = 0
                Dim PrvPara1 As Long = 0
                Dim ParaGrpHeadOption As Integer = 0
                Dim ParaGrpHeadOption2 As Integer = 0
                Dim ParaGrpHeadOption3 As Integer = 0
                ' The group's parameter configuration is fetched only when rows exist. Its three
                ' options decide, one per parameter, whether C1, C2 and C3 are stored as raw text
                ' (option 0) or converted to a parameter code with MasterParameterName2Code using
                ' PrvPara1.
                If RSMC.RecordCount > 0 Then
                    MC.GetParamGrpConfig(udtMasterItem.UnderGrp, ParaGrpHeadOption, ParaGrpHeadOption2, ParaGrpHeadOption3, 0, 0, PrvPara1)
                End If
                Do Until RSMC.EOF
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).Vchcode = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).Vchtype = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).Rectype = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).VchNo = ""
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).Dated = RSMC.Fields("date").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).VchDate = RSMC.Fields("date").Value
                    ' For every parameter row, the manufacture and expiry dates are fixed
                    ' literals, and the lot number and tracking ID are the fixed text "Opn.".
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).ManuFacDate = "01-Jan-2001"
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).ExpiryDate = "01-Jan-2001"
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).BatchNo = ""
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).ItemCode = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).MasterCode1 = udtMasterItem.OpnItm(i).MC
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).MasterCode2 = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).BinCode = udtMasterItem.OpnItm(i).udtItemBinRef(MCW).Bin
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).ItemSrno = 1
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).Srno = InvLow + 1
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).MainQty = RSMC.Fields("Value1").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).MainPrice = RSMC.Fields("D1").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).AltQty = RSMC.Fields("Value2").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).AltPrice = RSMC.Fields("D2").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).SubQty = RSMC.Fields("Value2").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).SubPrice = RSMC.Fields("D2").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).MRP = RSMC.Fields("D3").Value


                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).SalePrice1 = RSMC.Fields("D4").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).SalePrice2 = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).SalePrice3 = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).Narration = ""
                    If ParaGrpHeadOption = 0 Then
                        udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).Para1 = RSMC.Fields("C1").Value
                    Else
                        udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).Para1 = MC.MasterParameterName2Code(RSMC.Fields("C1").Value, 1, PrvPara1)
                    End If


                    If ParaGrpHeadOption2 = 0 Then
                        udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).Para2 = RSMC.Fields("C2").Value
                    Else
                        udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).Para2 = MC.MasterParameterName2Code(RSMC.Fields("C2").Value, 2, PrvPara1)
                    End If
                    If ParaGrpHeadOption3 = 0 Then
                        udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).Para3 = RSMC.Fields("C3").Value
                    Else
                        udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).Para3 = MC.MasterParameterName2Code(RSMC.Fields("C3").Value, 3, PrvPara1)
                    End If
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).Para4 = ""
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).Para5 = ""
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).ListPrice = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).Discount = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).Markup = 0

                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).Amount = RSMC.Fields("D5").Value
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).BCN = RSMC.Fields("BCN").Value.ToString.Trim
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).AutoBCN = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).LotNo = "Opn."
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).SupplierName = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).TargetMcCode = udtMasterItem.OpnItm(i).MC
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).TargetBinCode = udtMasterItem.OpnItm(i).udtItemBinRef(MCW).Bin
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).HSNCode = ""
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmParameterRef(InvLow).TrackingID = "Opn."


                    InvLow = InvLow + 1

                    RSMC.MoveNext()
                Loop
                RSMC.Close()

MultiMRPWise:
                ' MRPWise is reset for every centre row and set when that centre has Tran2 rows
                ' with Rectype 6, so after the loop it reflects the last centre processed.
                udtMasterItem.MRPWise = False
                Dim RSSubDetails As New ADODB.Recordset
                If RSSubDetails.State = ObjectStateEnum.adStateOpen Then RSSubDetails.Close()

                RSSubDetails.CursorLocation = ADODB.CursorLocationEnum.adUseClient

                RSSubDetails.Open("Select * From Tran2 Where Rectype=6 and mastercode1=" & P_RS.Fields("Code").Value & " and mastercode2=" & RSDetail.Fields("MasterCode2").Value & " Order by SrNo", BusyConn, adOpenDynamic, adLockBatchOptimistic)
                If RSSubDetails.RecordCount > 0 Then udtMasterItem.MRPWise = True
                ' The same query is run again on the reopened recordset, and its rows are copied
                ' as MRP-wise entries. Amount is written twice and keeps Value3, which V1, V3 and
                ' V5 also repeat.
                If RSSubDetails.State = ObjectStateEnum.adStateOpen Then RSSubDetails.Close()
                RSSubDetails.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                RSSubDetails.Open("Select * From Tran2 Where Rectype=6 and mastercode1=" & P_RS.Fields("Code").Value & " and mastercode2=" & RSDetail.Fields("MasterCode2").Value & " Order by SrNo", BusyConn, adOpenDynamic, adLockBatchOptimistic)

                ReDim udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmMRPWiseRef(0 To RSSubDetails.RecordCount - 1)
                InvLow = 0
                Do While RSSubDetails.EOF = False

                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmMRPWiseRef(InvLow).Vchcode = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmMRPWiseRef(InvLow).ItemSrno = 1
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmMRPWiseRef(InvLow).Srno = InvLow + 1
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmMRPWiseRef(InvLow).ItemCode = 0
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmMRPWiseRef(InvLow).MRP = RSSubDetails.Fields("D18").Value.ToString
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmMRPWiseRef(InvLow).SalePrice1 = RSSubDetails.Fields("D26").Value.ToString
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmMRPWiseRef(InvLow).SalePrice2 = RSSubDetails.Fields("D26").Value.ToString
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmMRPWiseRef(InvLow).SalePrice3 = RSSubDetails.Fields("D26").Value.ToString
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmMRPWiseRef(InvLow).Amount = RSSubDetails.Fields("D5").Value.ToString
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmMRPWiseRef(InvLow).MainQty = RSSubDetails.Fields("Value1").Value.ToString
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmMRPWiseRef(InvLow).MasterCode1 = udtMasterItem.OpnItm(i).MC
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmMRPWiseRef(InvLow).Amount = RSSubDetails.Fields("Value3").Value.ToString
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmMRPWiseRef(InvLow).V1 = RSSubDetails.Fields("Value3").Value.ToString
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmMRPWiseRef(InvLow).V3 = RSSubDetails.Fields("Value3").Value.ToString
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmMRPWiseRef(InvLow).V5 = RSSubDetails.Fields("Value3").Value.ToString
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmMRPWiseRef(InvLow).VchNo = ""
                    udtMasterItem.OpnItm(i).udtItemBinRef(MCW).udtItmMRPWiseRef(InvLow).BinCode = udtMasterItem.OpnItm(i).udtItemBinRef(MCW).Bin
                    InvLow = InvLow + 1
                    RSSubDetails.MoveNext()

                Loop
                RSSubDetails.Close()


                ' i advances only here, once per Tran4 row, which matches the exact sizing of
                ' OpnItm.
                i = i + 1
                RSDetail.MoveNext()
            Loop
            RSDetail.Close()
        End If
' Reached either after the opening block or by skipping it. A zero group or main unit means the
' dependency could not be created, so the item is logged with a message and not saved.
CreateNewMaster:

        If udtMasterItem.UnderGrp = 0 Then
            LastMsg = "Item Group Not Found"
            GoTo SaveItemMaster
        End If
        If udtMasterItem.MainUnit = 0 Then
            LastMsg = "Item Main Unit Not Found"
            GoTo SaveItemMaster
        End If

        ' Marker lines bracket the save call in MasterSavingLog.txt, which shows whether a long
        ' save finished.
        SaveMasterLogFile("Send To Den21")
        LastMsg = C_MC.SetItemMaster(udtMasterItem, DollarUserName)
        SaveMasterLogFile("Completed Den21")
' Single exit for logging. RSPL may still be open here from the MasterSupport queries or from
' Folio1, so its state is checked before closing.
SaveItemMaster:
        If RSPL.State = ObjectStateEnum.adStateOpen Then RSPL.Close()
        SaveLog("Item Master", udtMasterItem.Name, LastMsg)
    End Sub

    ''' <summary>
    ''' Copies a bill sundry. Unlike most Add routines, a match from 1 to 4999 in modify mode is not
    ''' skipped. Instead, the stored bill sundry is loaded, and only the accounting flags, posting
    ''' accounts and goods flags from EditExistingBS onward are overwritten before saving.
    ''' </summary>
    Public Sub AddBillSundry(ByVal P_RS As ADODB.Recordset)

        Dim LastMsg As String
        Dim udtMasterBillSundry As New udtMasterBillSundry
        If ModifyExistingMaster Then
            udtMasterBillSundry.MasterCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)
        End If
        ' Outside modify mode MasterCode is zero at this point, so this branch is taken only in
        ' modify mode.
        If udtMasterBillSundry.MasterCode > 0 And udtMasterBillSundry.MasterCode < 5000 Then
            udtMasterBillSundry = LoadBSundryMaster(udtMasterBillSundry.MasterCode)
            GoTo EditExistingBS
        End If

        Dim lastCode As Long
        If ModifyExistingMaster = False Then
            lastCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)

            If lastCode > 0 And lastCode < 5000 Then
                Exit Sub
            End If

        End If

        udtMasterBillSundry.Name = P_RS.Fields("Name").Value
        udtMasterBillSundry.PrintName = P_RS.Fields("PrintName").Value
        udtMasterBillSundry.AliasName = P_RS.Fields("Alias").Value

        ' The type flag is inverted: I1 of 0 gives Type 1, and any other value gives Type 0.
        If P_RS.Fields("I1").Value = 0 Then
            udtMasterBillSundry.Type = 1
        Else

            udtMasterBillSundry.Type = 0
        End If

        udtMasterBillSundry.BSPercentAppliedOn = 0
        udtMasterBillSundry.DefaultValue = P_RS.Fields("D2").Value
        udtMasterBillSundry.SubTotalHeading = P_RS.Fields("C1").Value
        udtMasterBillSundry.ConsolidateBSAmt = P_RS.Fields("B6").Value


        ' PrvBSNo is the source I4 plus one.
        udtMasterBillSundry.PrvBSNo = P_RS.Fields("I4").Value + 1
        udtMasterBillSundry.BSCalAccount = CreateMasterAuto(P_RS.Fields("CM11").Value, BusyMasterTypeEnum.BillSundry)
        ' I6 of zero means no rounding. Otherwise rounding is on and the limit is I6 minus one, so
        ' I6 of 3 gives a limit of 2.
        If P_RS.Fields("I6").Value = 0 Then
            udtMasterBillSundry.RoundOffBS = False
            udtMasterBillSundry.RoundOffBSLimit = P_RS.Fields("I6").Value
        Else
            udtMasterBillSundry.RoundOffBS = True
            udtMasterBillSundry.RoundOffBSLimit = P_RS.Fields("I6").Value - 1
        End If
        udtMasterBillSundry.RoundOffNearTo = P_RS.Fields("I7").Value

        ' Source nature codes are renumbered. Codes 0 to 3 keep their value; 52, 51, 53, 54, 55
        ' and 56 map to 4, 5, 6, 7, 8 and 20; and 57 or any unlisted code maps to 0.
        Select Case P_RS.Fields("I5").Value

            Case 0
                udtMasterBillSundry.Nature = 0
            Case 1
                udtMasterBillSundry.Nature = 1
            Case 2
                udtMasterBillSundry.Nature = 2
            Case 3
                udtMasterBillSundry.Nature = 3
            Case 52
                udtMasterBillSundry.Nature = 4
            Case 51
                udtMasterBillSundry.Nature = 5
            Case 53
                udtMasterBillSundry.Nature = 6
            Case 54
                udtMasterBillSundry.Nature = 7
            Case 55
                udtMasterBillSundry.Nature = 8
            Case 56
                udtMasterBillSundry.Nature = 20
            Case 57
                udtMasterBillSundry.Nature = 0
            Case 11
                udtMasterBillSundry.Nature = 9
            Case 12
                udtMasterBillSundry.Nature = 10
            Case 13
                udtMasterBillSundry.Nature = 11
            Case 14
                udtMasterBillSundry.Nature = 12
            Case 21
                udtMasterBillSundry.Nature = 13
            Case 24
                udtMasterBillSundry.Nature = 14
            Case 25
                udtMasterBillSundry.Nature = 15
            Case 22
                udtMasterBillSundry.Nature = 16
            Case 23
                udtMasterBillSundry.Nature = 19
            Case 31
                udtMasterBillSundry.Nature = 18
            Case Else
                udtMasterBillSundry.Nature = 0
        End Select


        ' Codes 3 and 5 both map to 2, and values outside the list leave BSFedAs at its default or
        ' loaded value.
        Select Case P_RS.Fields("I2").Value
            Case 0
                udtMasterBillSundry.BSFedAs = 0
            Case 2
                udtMasterBillSundry.BSFedAs = 1
            Case 3
                udtMasterBillSundry.BSFedAs = 2
            Case 5
                udtMasterBillSundry.BSFedAs = 2
            Case 1
                udtMasterBillSundry.BSFedAs = 3
        End Select

        ' Codes 8 and 9 both map to 5 and differ only in BSCalculatedOn (0 or 1). Unlisted values
        ' keep the 0 set above.
        Select Case P_RS.Fields("I3").Value

            Case 2
                udtMasterBillSundry.BSPercentAppliedOn = 0
            Case 0
                udtMasterBillSundry.BSPercentAppliedOn = 1
            Case 1
                udtMasterBillSundry.BSPercentAppliedOn = 2
            Case 6
                udtMasterBillSundry.BSPercentAppliedOn = 3
            Case 4
                udtMasterBillSundry.BSPercentAppliedOn = 4
            Case 8
                udtMasterBillSundry.BSPercentAppliedOn = 5
                udtMasterBillSundry.BSCalculatedOn = 0
            Case 9
                udtMasterBillSundry.BSPercentAppliedOn = 5
                udtMasterBillSundry.BSCalculatedOn = 1


            Case 10
                udtMasterBillSundry.BSPercentAppliedOn = 6
        End Select

' New bill sundries and loaded ones both continue from here.
EditExistingBS:

        ' B1 is assigned first, but SaleAffectAccounting is then set from the inverted B9 below,
        ' so B9 decides the final value.
        udtMasterBillSundry.SaleAffectAccounting = P_RS.Fields("B1").Value
        ' The sale account flag is the inverse of B11, but it is forced off when CM1 holds no
        ' account code.
        If P_RS.Fields("B11").Value = True Then
            udtMasterBillSundry.SaleSpcAccHere = False
        Else
            udtMasterBillSundry.SaleSpcAccHere = True
        End If

        If P_RS.Fields("CM1").Value = 0 Then
            udtMasterBillSundry.SaleSpcAccHere = False
        End If


        If P_RS.Fields("B9").Value = False Then
            udtMasterBillSundry.SaleAffectAccounting = True
        Else
            udtMasterBillSundry.SaleAffectAccounting = False
        End If

        ' Adjusting in the amount is on only when B11 is False and CM1 is 0; a CM1 account or a
        ' True B11 turns it off.
        If P_RS.Fields("B11").Value = False And P_RS.Fields("CM1").Value = 0 Then
            udtMasterBillSundry.SaleAdjustInAmt = True
        Else
            udtMasterBillSundry.SaleAdjustInAmt = False
        End If

        'Sale Party
        If P_RS.Fields("B12").Value = True Then
            udtMasterBillSundry.SaleSpcPartyHere = False
        Else
            udtMasterBillSundry.SaleSpcPartyHere = True
        End If

        If P_RS.Fields("CM3").Value = 0 Then
            udtMasterBillSundry.SaleSpcPartyHere = False
        End If


        ' The sale party flags follow the same pattern, with B12 and CM3.
        If P_RS.Fields("B12").Value = False And P_RS.Fields("CM3").Value = 0 Then
            udtMasterBillSundry.SaleAdjustPartyAmt = True
        Else
            udtMasterBillSundry.SaleAdjustPartyAmt = False
        End If

        ' PurAffectAccounting is the inverse of B10, just as the sale flag is the inverse of B9.
        ' The purchase account and party flags below follow B13 with CM2 and B14 with CM4.
        If P_RS.Fields("B10").Value = False Then
            udtMasterBillSundry.PurAffectAccounting = True
        Else
            udtMasterBillSundry.PurAffectAccounting = False
        End If

        'Purchase Sp Account
        If P_RS.Fields("B13").Value = True Then
            udtMasterBillSundry.PurSpcAccHere = False
        Else
            udtMasterBillSundry.PurSpcAccHere = True
        End If

        If P_RS.Fields("CM2").Value = 0 Then
            udtMasterBillSundry.PurSpcAccHere = False
        End If


        If P_RS.Fields("B13").Value = False And P_RS.Fields("CM2").Value = 0 Then
            udtMasterBillSundry.PurAdjustInAmt = True
        Else
            udtMasterBillSundry.PurAdjustInAmt = False
        End If

        'Purchase Sp party

        If P_RS.Fields("B14").Value = True Then
            udtMasterBillSundry.PurSpcPartyHere = False
        Else
            udtMasterBillSundry.PurSpcPartyHere = True
        End If

        If P_RS.Fields("CM4").Value = 0 Then
            udtMasterBillSundry.PurSpcPartyHere = False
        End If


        If P_RS.Fields("B14").Value = False And P_RS.Fields("CM4").Value = 0 Then
            udtMasterBillSundry.PurAdjustPartyAmt = True
        Else
            udtMasterBillSundry.PurAdjustPartyAmt = False
        End If

        ' The posting accounts are created through CreateMasterAuto. Unresolved sale and purchase
        ' accounts fall back to the fixed codes 4 and 5, while party accounts stay 0.
        udtMasterBillSundry.SaleAccHeadPost = CreateMasterAuto(P_RS.Fields("CM1").Value, BusyMasterTypeEnum.Accounts)
        udtMasterBillSundry.PurAccHeadPost = CreateMasterAuto(P_RS.Fields("CM2").Value, BusyMasterTypeEnum.Accounts)
        udtMasterBillSundry.SalePartyHeadPost = CreateMasterAuto(P_RS.Fields("CM3").Value, BusyMasterTypeEnum.Accounts)
        udtMasterBillSundry.PurPartyHeadPost = CreateMasterAuto(P_RS.Fields("CM4").Value, BusyMasterTypeEnum.Accounts)

        If udtMasterBillSundry.SaleAccHeadPost = 0 Then udtMasterBillSundry.SaleAccHeadPost = 4
        If udtMasterBillSundry.PurAccHeadPost = 0 Then udtMasterBillSundry.PurAccHeadPost = 5


        ' The goods flags B1 to B5 are copied as they stand for sale, purchase, material issue,
        ' material receipt and stock transfer.
        udtMasterBillSundry.AffectGoodsInSale = P_RS.Fields("B1").Value
        udtMasterBillSundry.AffectGoodsInPurchase = P_RS.Fields("B2").Value
        udtMasterBillSundry.AffectGoodsInMatIssue = P_RS.Fields("B3").Value
        udtMasterBillSundry.AffectGoodsInMatReceipt = P_RS.Fields("B4").Value
        udtMasterBillSundry.AffectGoodsInStkTransfer = P_RS.Fields("B5").Value


        LastMsg = C_MC.SetBillSundryMaster(udtMasterBillSundry, DollarUserName)
        SaveLog("Bill Sundry", udtMasterBillSundry.Name, LastMsg)

    End Sub

    ''' <summary>
    ''' Copies a tax category. Base rates and basis settings come from the first MasterSupport row
    ''' with I3 of 1 dated on or before the fixed date in the query, and the rate history grid comes
    ''' from rows dated on or after it. Errors are ignored statement by statement, so a missing row
    ''' leaves the affected members at their defaults and the category is still saved.
    ''' </summary>
    Public Sub AddTaxCategory(ByVal P_RS As ADODB.Recordset)
        On Error Resume Next

        Dim i, K As Integer
        Dim LastMsg As String
        Dim udtTaxCate As New udtMasterTaxCategory
        Dim RS As New ADODB.Recordset
        ' Opened before the existence checks, so the query runs even for masters that are then
        ' skipped. Only the current row is read.
        RS.Open("Select * From MasterSupport Where I3=1 and   Date<=" & GetDateQryStrDollar(GetDateString("01-01-2000")) & "  and   MasterCode=" & P_RS.Fields("Code").Value, BusyConn, adOpenDynamic, adLockBatchOptimistic)

        If ModifyExistingMaster Then

            udtTaxCate.MasterCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)

        End If
        If udtTaxCate.MasterCode > 0 And udtTaxCate.MasterCode < 5000 Then Exit Sub

        Dim lastCode As Long
        If ModifyExistingMaster = False Then
            lastCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)

            If lastCode > 0 And lastCode < 5000 Then
                Exit Sub
            End If

        End If

        udtTaxCate.Name = P_RS.Fields("Name").Value
        udtTaxCate.TaxCGST = RS.Fields("D1").Value
        udtTaxCate.TaxSGST = RS.Fields("D8").Value
        udtTaxCate.TaxIGST = RS.Fields("D2").Value
        udtTaxCate.SpecifyCessRate = RS.Fields("D3").Value
        udtTaxCate.SpecifyACessRate = RS.Fields("D14").Value

        ' Cess and additional cess are enabled exactly when their rate is above zero.
        If udtTaxCate.SpecifyCessRate > 0 Then
            udtTaxCate.EnableCess = True
        Else
            udtTaxCate.EnableCess = False
        End If

        If udtTaxCate.SpecifyACessRate > 0 Then
            udtTaxCate.EnableACess = True
        Else
            udtTaxCate.EnableACess = False
        End If

        udtTaxCate.Type = P_RS.Fields("I1").Value
        udtTaxCate.TaxMRPName = "Inclusive"
        udtTaxCate.TaxOnMRP = RS.Fields("B1").Value
        udtTaxCate.CalTaxOn = RS.Fields("D7").Value

        udtTaxCate.TaxChange = RS.Fields("B3").Value

        udtTaxCate.BasisAmt = RS.Fields("D13").Value
        udtTaxCate.BasisIGST = RS.Fields("D11").Value
        udtTaxCate.BasisCGST = RS.Fields("D9").Value
        udtTaxCate.BasisSGST = RS.Fields("D10").Value

        ' BasisCondition ends as 19 whatever I5 holds. BasisAppOn is 16 when I4 is 0 and 18
        ' otherwise.
        If RS.Fields("I5").Value = 3 Then
            udtTaxCate.BasisCondition = 19
        Else
            udtTaxCate.BasisCondition = 19
        End If

        If RS.Fields("I4").Value = 0 Then
            udtTaxCate.BasisAppOn = 16
        Else
            udtTaxCate.BasisAppOn = 18
        End If
        If RS.State = ObjectStateEnum.adStateOpen Then RS.Close()

        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The second query has no I3 filter, so every dated row of the category on or after the
        ' date enters the grid. Info is sized to the row count plus one, leaving one trailing
        ' element empty, and i starts at 0.
        RS.Open("Select * From MasterSupport Where   Date>=" & GetDateQryStrDollar(GetDateString("01-01-2000")) & "  and   MasterCode=" & P_RS.Fields("Code").Value, BusyConn, adOpenDynamic, adLockBatchOptimistic)

        ReDim udtTaxCate.Info(0 To RS.RecordCount)
        If RS.RecordCount > 0 Then
            udtTaxCate.EnableGrid = True
        End If
        Do While RS.EOF = False

            udtTaxCate.Info(i).SrNo = i + 1
            udtTaxCate.Info(i).WEF = RS.Fields("Date").Value
            udtTaxCate.Info(i).IGSTPer = RS.Fields("D2").Value
            udtTaxCate.Info(i).CGSTPer = RS.Fields("D1").Value
            udtTaxCate.Info(i).SGSTPer = RS.Fields("D8").Value
            udtTaxCate.Info(i).CessPer = RS.Fields("D3").Value
            udtTaxCate.Info(i).ACessPer = RS.Fields("D14").Value
            udtTaxCate.Info(i).PriceBaseTaxBasis = 0
            ' Every grid row gets TaxType 10 and PriceBaseTaxBasis 0.
            udtTaxCate.Info(i).TaxType = 10

            RS.MoveNext()

            i = i + 1
        Loop



        LastMsg = C_MC.SetTaxCategoryMaster(udtTaxCate, DollarUserName)

        SaveLog("Tax Category", udtTaxCate.Name, LastMsg)

    End Sub

    ''' <summary>
    ''' Copies a material centre group, with the same checks and top-down parent creation as
    ''' AddAccountGroup.
    ''' </summary>
    Public Sub AddMaterialCenterGroup(ByVal P_RS As ADODB.Recordset)
        Dim LastMsg As String
        Dim udtMasterMCGrp As New udtMasterMCGrp
        If ModifyExistingMaster Then
            udtMasterMCGrp.MasterCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)
        End If
        If udtMasterMCGrp.MasterCode > 0 And udtMasterMCGrp.MasterCode < 5000 Then Exit Sub

        Dim lastCode As Long
        If ModifyExistingMaster = False Then
            lastCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)

            If lastCode > 0 And lastCode < 5000 Then
                Exit Sub
            End If

        End If

        udtMasterMCGrp.Name = P_RS.Fields("Name").Value
        udtMasterMCGrp.AliasName = P_RS.Fields("Alias").Value

        If P_RS.Fields("ParentGrp").Value = 0 Then
            udtMasterMCGrp.PrimaryGrp = True
            udtMasterMCGrp.UnderGrp = 0
        Else

            udtMasterMCGrp.PrimaryGrp = False
            udtMasterMCGrp.UnderGrp = CreateMasterAuto(P_RS.Fields("ParentGrp").Value, BusyMasterTypeEnum.CostCenterGroups)
        End If

        LastMsg = C_MC.SetMCGrpMaster(udtMasterMCGrp, DollarUserName)
        SaveLog("MC Group", udtMasterMCGrp.Name, LastMsg)
    End Sub

    ''' <summary>
    ''' Copies a material centre, resolving its stock account (CM1) and group (ParentGrp) first; a
    ''' zero ParentGrp gives group 0 without a lookup. The address and pin code come from
    ''' MasterAddressInfo and are set to empty strings when no record exists.
    ''' </summary>
    Public Sub AddMaterialCenter(ByVal P_RS As ADODB.Recordset)
        Dim LastMsg As String
        Dim RS As New ADODB.Recordset
        Dim udtMasterMC As New udtMasterMC
        If ModifyExistingMaster Then
            udtMasterMC.MasterCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)
        End If
        If udtMasterMC.MasterCode > 0 And udtMasterMC.MasterCode < 5000 Then Exit Sub

        Dim lastCode As Long
        If ModifyExistingMaster = False Then
            lastCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)

            If lastCode > 0 And lastCode < 5000 Then
                Exit Sub
            End If

        End If

        udtMasterMC.Name = P_RS.Fields("Name").Value
        udtMasterMC.AliasName = P_RS.Fields("Alias").Value
        udtMasterMC.PrintName = P_RS.Fields("PrintName").Value

        udtMasterMC.StockAccount = CreateMasterAuto(P_RS.Fields("CM1").Value, BusyMasterTypeEnum.Accounts)
        udtMasterMC.Group = CreateMasterAuto(P_RS.Fields("ParentGrp").Value, BusyMasterTypeEnum.CostCenterGroups)

        udtMasterMC.ReflectBSheet = P_RS.Fields("B1").Value

        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RS.Open("Select * From MasterAddressInfo  Where MasterCode=" & P_RS.Fields("Code").Value, BusyConn, adOpenDynamic, adLockBatchOptimistic)
        If RS.RecordCount > 0 Then
            udtMasterMC.Add1 = RS.Fields("Address1").Value
            udtMasterMC.Add2 = RS.Fields("Address2").Value
            udtMasterMC.Add3 = RS.Fields("Address3").Value
            udtMasterMC.Add4 = RS.Fields("Address4").Value
            udtMasterMC.Pincode = RS.Fields("PinCode").Value

        Else
            udtMasterMC.Add1 = ""
            udtMasterMC.Add2 = ""
            udtMasterMC.Add3 = ""
            udtMasterMC.Add4 = ""
            udtMasterMC.Pincode = ""
        End If

        LastMsg = C_MC.SetMCMaster(udtMasterMC, DollarUserName)
        SaveLog("Material Centre", udtMasterMC.Name, LastMsg)
    End Sub

    ''' <summary>
    ''' Copies a salesman: credit and debit accounts come from CM1, CM2 and CM4, and the type is
    ''' found by the name "Salesman1". Address and contact details come from MasterAddressInfo and
    ''' are left unset when no record exists.
    ''' </summary>
    Public Sub AddSalesMan(ByVal P_RS As ADODB.Recordset)
        Dim LastMsg As String
        Dim RS As New ADODB.Recordset
        Dim udtMasterSalesMan As New udtMasterSalesMan
        If ModifyExistingMaster Then
            udtMasterSalesMan.MasterCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)
        End If
        If udtMasterSalesMan.MasterCode > 0 And udtMasterSalesMan.MasterCode < 5000 Then Exit Sub

        Dim lastCode As Long
        If ModifyExistingMaster = False Then
            lastCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)

            If lastCode > 0 And lastCode < 5000 Then
                Exit Sub
            End If

        End If

        udtMasterSalesMan.Name = P_RS.Fields("Name").Value
        udtMasterSalesMan.AliasName = P_RS.Fields("Alias").Value
        udtMasterSalesMan.PrintName = P_RS.Fields("PrintName").Value

        udtMasterSalesMan.SalesManCreditAcc = CreateMasterAuto(P_RS.Fields("CM1").Value, BusyMasterTypeEnum.Accounts)
        udtMasterSalesMan.SalesManDebitSaleAmt = CreateMasterAuto(P_RS.Fields("CM2").Value, BusyMasterTypeEnum.Accounts)
        udtMasterSalesMan.SalesManDebitPurAmt = CreateMasterAuto(P_RS.Fields("CM4").Value, BusyMasterTypeEnum.Accounts)

        udtMasterSalesMan.SalesManType = C_MS.MasterName2Code("Salesman1", 117, 0)
        udtMasterSalesMan.Commision = P_RS.Fields("D1").Value
        ' Commission mode: I1 of 0 gives 0, 1 and 4 both give 1, 2 gives 2 and 3 gives 3. Other
        ' values leave the default.
        If P_RS.Fields("I1").Value = 0 Then
            udtMasterSalesMan.CommMode = 0
        ElseIf P_RS.Fields("I1").Value = 4 Then
            udtMasterSalesMan.CommMode = 1
        ElseIf P_RS.Fields("I1").Value = 1 Then

            udtMasterSalesMan.CommMode = 1
        ElseIf P_RS.Fields("I1").Value = 2 Then

            udtMasterSalesMan.CommMode = 2
        ElseIf P_RS.Fields("I1").Value = 3 Then
            udtMasterSalesMan.CommMode = 3
        End If

        udtMasterSalesMan.SalesManAppliedOn = 0

        udtMasterSalesMan.CommDetails = P_RS.Fields("B1").Value
        udtMasterSalesMan.CommFrz = P_RS.Fields("B2").Value


        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RS.Open("Select * From MasterAddressInfo  Where MasterCode=" & P_RS.Fields("Code").Value, BusyConn, adOpenDynamic, adLockBatchOptimistic)
        If RS.RecordCount > 0 Then
            udtMasterSalesMan.Add1 = RS.Fields("Address1").Value
            udtMasterSalesMan.Add2 = RS.Fields("Address2").Value
            udtMasterSalesMan.Add3 = RS.Fields("Address3").Value
            udtMasterSalesMan.Add4 = RS.Fields("Address4").Value

            udtMasterSalesMan.Email = RS.Fields("Email").Value
            udtMasterSalesMan.MobNo = RS.Fields("Mobile").Value
            udtMasterSalesMan.Telno = RS.Fields("TelNo").Value

        End If

        LastMsg = C_MC.SetSaleManMaster(udtMasterSalesMan, DollarUserName)
        SaveLog("Sales Man", udtMasterSalesMan.Name, LastMsg)
    End Sub

    ''' <summary>
    ''' Copies an account with its addresses, tax settings, default sale and purchase types and
    ''' salesman. When openings are imported, it also copies the opening balance and bill-wise
    ''' references. Unlike most Add routines, modify mode has no 1-to-4999 exit: any match found by
    ''' name is loaded and saved again, unless ImportNewMasterOnly reports it.
    ''' </summary>
    Public Sub AddAccountMaster(ByVal P_RS As ADODB.Recordset)
        SaveMasterLogFile("Start")
        Dim LastMsg As String
        Dim RS, RS1 As New ADODB.Recordset
        Dim udtMasterAcc As New udtMasterAcc
        RS1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        udtMasterAcc.Name = P_RS.Fields("Name").Value
        Dim lastCode As Long
        If ModifyExistingMaster Then
            udtMasterAcc.MasterCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)
        End If
        ' MasterCode can be non-zero here only in modify mode. With ImportNewMasterOnly set, the
        ' match is then logged as existing, and nothing is queried or saved.
        If udtMasterAcc.MasterCode > 0 And ImportNewMasterOnly Then
            LastMsg = "Master Already Exist   !"
            GoTo SaveLogParty
        End If

        If ModifyExistingMaster = False Then
            lastCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)

            If lastCode > 0 And lastCode < 5000 Then
                Exit Sub
            End If
            If lastCode > 0 And ImportNewMasterOnly Then
                LastMsg = "Master Already Exist   !"
                GoTo SaveLogParty
            End If
        End If


        ' An existing account is loaded so that members not assigned below keep their stored
        ' values.
        If udtMasterAcc.MasterCode > 0 Then
            SaveMasterLogFile("Start Modify Master")
            udtMasterAcc = C_MC.LoadAccMaster(udtMasterAcc.MasterCode, 0, "")
            SaveMasterLogFile("Complete Modify Master")
        End If

        RS1.Open("Select * From Folio1  Where MasterCode=" & P_RS.Fields("Code").Value, BusyConn, adOpenDynamic, adLockBatchOptimistic)

        udtMasterAcc.Name = P_RS.Fields("Name").Value
        udtMasterAcc.AliasName = P_RS.Fields("Alias").Value
        udtMasterAcc.PrintName = P_RS.Fields("PrintName").Value

        udtMasterAcc.UnderGrp = CreateMasterAuto(P_RS.Fields("ParentGrp").Value, BusyMasterTypeEnum.AccountGroups)
        udtMasterAcc.BillByBill = P_RS.Fields("B2").Value

        udtMasterAcc.CreditDaySale = P_RS.Fields("I2").Value
        udtMasterAcc.CreditDayPur = P_RS.Fields("I1").Value

        udtMasterAcc.External = True
        udtMasterAcc.MultiCurrency = P_RS.Fields("B1").Value

        udtMasterAcc.EnableBudget = P_RS.Fields("B4").Value

        udtMasterAcc.SpcDefSaleType = P_RS.Fields("B19").Value
        udtMasterAcc.SpcDefPurType = P_RS.Fields("B20").Value

        udtMasterAcc.FreezeSaleType = P_RS.Fields("B21").Value
        udtMasterAcc.FreezePurType = P_RS.Fields("B22").Value
        udtMasterAcc.MaxCrLmt = P_RS.Fields("D1").Value
        udtMasterAcc.MaintainCr = P_RS.Fields("B6").Value

        ' The birth, anniversary and purchase dates are not read from the source; all three take
        ' the financial year start date as dd-MM-yyyy text.
        udtMasterAcc.DateofBirth = Strings.Format(Busy_Comp_Dets.FinYrStartDate, "dd-MM-yyyy")

        udtMasterAcc.DateOfAnniversary = Strings.Format(Busy_Comp_Dets.FinYrStartDate, "dd-MM-yyyy")
        udtMasterAcc.PurchaseDate = Strings.Format(Busy_Comp_Dets.FinYrStartDate, "dd-MM-yyyy")

        udtMasterAcc.DefaultSaleType = CreateMasterAuto(P_RS.Fields("CM6").Value, BusyMasterTypeEnum.SaleType)
        udtMasterAcc.DefaultPurcType = CreateMasterAuto(P_RS.Fields("CM7").Value, BusyMasterTypeEnum.PurchaseType)

        'Salesman Details

        udtMasterAcc.udtSalemanDetails.SalesmanName1 = CreateMasterAuto(P_RS.Fields("CM3").Value, BusyMasterTypeEnum.SalesMan)
        ' Salesman slot 1 is always marked as specified, but SpcSalesman turns on only when a
        ' salesman code was obtained from CM3. The commission comes from d13.
        udtMasterAcc.udtSalemanDetails.SpecifySalesman1 = True
        udtMasterAcc.udtSalemanDetails.Mode1 = 0
        udtMasterAcc.udtSalemanDetails.Commission1 = P_RS.Fields("d13").Value
        udtMasterAcc.udtSalemanDetails.SalesManAppliedOn1 = 0

        If udtMasterAcc.udtSalemanDetails.SalesmanName1 > 0 Then udtMasterAcc.SpcSalesman = True

        udtMasterAcc.Bundle_SalePrice = 3


        ' I14 values 0 to 3 give dealer types 25, 22, 23 and 24, and other values leave TypeDealer
        ' unchanged.
        If P_RS.Fields("I14").Value = 0 Then
            udtMasterAcc.TypeDealer = 25

        ElseIf P_RS.Fields("I14").Value = 1 Then
            udtMasterAcc.TypeDealer = 22
        ElseIf P_RS.Fields("I14").Value = 2 Then
            udtMasterAcc.TypeDealer = 23
        ElseIf P_RS.Fields("I14").Value = 3 Then
            udtMasterAcc.TypeDealer = 24

        End If

        ' Source tax type codes are renumbered; 0 and any unlisted code both give 14.
        Select Case P_RS.Fields("I5").Value

            Case 2 'Consumer
                udtMasterAcc.TaxType = 15
            Case 11 ' CST
                udtMasterAcc.TaxType = 18
            Case 73 'GSTC2
                udtMasterAcc.TaxType = 0
            Case 72 'GSTC1
                udtMasterAcc.TaxType = 1
            Case 71 'GSTB
                udtMasterAcc.TaxType = 2
            Case 74 'GSTC3
                udtMasterAcc.TaxType = 6
            Case 75 'GSTC4
                udtMasterAcc.TaxType = 7
            Case 83
                udtMasterAcc.TaxType = 3
            Case 82
                udtMasterAcc.TaxType = 5
            Case 81
                udtMasterAcc.TaxType = 4
            Case 84
                udtMasterAcc.TaxType = 8
            Case 1
                udtMasterAcc.TaxType = 19
            Case 42
                udtMasterAcc.TaxType = 10
            Case 43
                udtMasterAcc.TaxType = 11
            Case 5 ' VAT
                udtMasterAcc.TaxType = 20
            Case 31 'ADAT(VAT) State
                udtMasterAcc.TaxType = 21
            Case 32 'ADAT(VAT)-Other
                udtMasterAcc.TaxType = 22
            Case 6 ' SALES TAX
                udtMasterAcc.TaxType = 13
            Case 0 ' None
                udtMasterAcc.TaxType = 14
            Case Else
                udtMasterAcc.TaxType = 14
        End Select

        ' Only the first Folio1 row is used. A positive balance keeps its value with DRCR 2, while
        ' zero or a negative balance gets DRCR 1 and is made positive: D1 of -1500 gives 1500 with
        ' DRCR 1. D4 feeds the previous balance in the same way.
        If ImportMasterOpening Then
            If (RS1.RecordCount > 0) Then
                udtMasterAcc.OpnBal = RS1.Fields("D1").Value
                udtMasterAcc.PrvBal = RS1.Fields("D4").Value
                If udtMasterAcc.OpnBal > 0 Then
                    udtMasterAcc.OpnBalDRCR = 2
                Else
                    udtMasterAcc.OpnBalDRCR = 1
                    udtMasterAcc.OpnBal = udtMasterAcc.OpnBal * -1
                End If
                If udtMasterAcc.PrvBal > 0 Then
                    udtMasterAcc.PrvBalDRCR = 2
                Else
                    udtMasterAcc.PrvBalDRCR = 1
                    udtMasterAcc.PrvBal = udtMasterAcc.PrvBal * -1
                End If
            End If
        End If

        ' No error handler is active yet, so an error while copying these fields leaves the
        ' routine before anything is saved or logged.
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RS.Open("Select * From MasterAddressInfo  Where MasterCode=" & P_RS.Fields("Code").Value, BusyConn, adOpenDynamic, adLockBatchOptimistic)
        If RS.RecordCount > 0 Then
            udtMasterAcc.DrugLic1 = RS.Fields("DlNo").Value
            udtMasterAcc.DrugLic2 = RS.Fields("DlNo2").Value
            udtMasterAcc.Add1 = RS.Fields("Address1").Value
            udtMasterAcc.Add2 = RS.Fields("Address2").Value
            udtMasterAcc.Add3 = RS.Fields("Address3").Value
            udtMasterAcc.Add4 = RS.Fields("Address4").Value
            udtMasterAcc.Fax = RS.Fields("Fax").Value
            udtMasterAcc.TelNo = RS.Fields("TelNo").Value
            udtMasterAcc.EMAil = RS.Fields("Email").Value
            udtMasterAcc.MobileNo = RS.Fields("Mobile").Value

            udtMasterAcc.LSTNo = RS.Fields("LST").Value
            udtMasterAcc.CSTNo = RS.Fields("TinNo").Value
            udtMasterAcc.IECode = RS.Fields("ST37").Value
            udtMasterAcc.ITPan = RS.Fields("ITPan").Value
            udtMasterAcc.Ward = RS.Fields("ITWARd").Value
            udtMasterAcc.Distance = RS.Fields("Distance").Value
            udtMasterAcc.ContactPerson = RS.Fields("Contact").Value
            udtMasterAcc.GSTIN = RS.Fields("GSTNo").Value

            ' Country, state and city are matched by name in the target, falling back to the
            ' entries named "INDIA", "Delhi" and "Default City". The city fallback is looked up
            ' under type 114, not 57.
            udtMasterAcc.CountryName = C_MS.MasterName2Code(BusyMasterCode2Name(RS.Fields("CountryCodeLong").Value), 55, 0)
            If udtMasterAcc.CountryName = 0 Then udtMasterAcc.CountryName = C_MS.MasterName2Code("INDIA", 55, 0)

            udtMasterAcc.StateName = C_MS.MasterName2Code(BusyMasterCode2Name(RS.Fields("StateCodeLong").Value), enm_Masters.OtherState, 0)
            If udtMasterAcc.StateName = 0 Then udtMasterAcc.StateName = C_MS.MasterName2Code("Delhi", enm_Masters.OtherState, 0)

            udtMasterAcc.City = C_MS.MasterName2Code(BusyMasterCode2Name(RS.Fields("CityCodeLong").Value), 57, 0)
            If udtMasterAcc.City = 0 Then udtMasterAcc.City = C_MS.MasterName2Code("Default City", 114, 0)

            udtMasterAcc.PinCode = RS.Fields("PinCode").Value
            udtMasterAcc.Transport = RS.Fields("Transport").Value

            ' The transport is created as a general master by name, while the account keeps only
            ' the transport text; the returned code is not used.
            CreateMasterGeneralAuto(RS.Fields("Transport").Value, 70)

            udtMasterAcc.Station = RS.Fields("Station").Value
            udtMasterAcc.BankAccNo = RS.Fields("Accno").Value
            udtMasterAcc.AadhaarNo = RS.Fields("C3").Value
            ' The bank name in C4 becomes a general bank master whose code is stored, with the
            ' "None" bank as the fallback.
            udtMasterAcc.BankName = CreateMasterGeneralAuto(RS.Fields("C4").Value, 108)

            If udtMasterAcc.BankName = 0 Then udtMasterAcc.BankName = C_MS.MasterName2Code("None", 108, 0)

            udtMasterAcc.IFSCCode = RS.Fields("C5").Value

            udtMasterAcc.Distance = RS.Fields("Distance").Value
            ' The alternate address and contacts copy the primary ones, and SkypeAlt takes the
            ' alternate mobile number.
            udtMasterAcc.AddAlt1 = udtMasterAcc.Add1
            udtMasterAcc.AddAlt2 = udtMasterAcc.Add2
            udtMasterAcc.AddAlt3 = udtMasterAcc.Add3
            udtMasterAcc.AddAlt4 = udtMasterAcc.Add4

            udtMasterAcc.CountryNameAlt = udtMasterAcc.CountryName
            udtMasterAcc.StateNameAlt = udtMasterAcc.StateName
            udtMasterAcc.CityAlt = udtMasterAcc.City

            udtMasterAcc.TelNoAlt = udtMasterAcc.TelNo
            udtMasterAcc.MobileNoAlt = udtMasterAcc.MobileNo
            udtMasterAcc.EMAilAlt = udtMasterAcc.EMAil
            udtMasterAcc.ContactPersonAlt = udtMasterAcc.ContactPerson

            udtMasterAcc.ChequeName = P_RS.Fields("C2").Value

            udtMasterAcc.SkypeAlt = udtMasterAcc.MobileNoAlt

            udtMasterAcc.OptFld1 = RS.Fields("OF1").Value
            udtMasterAcc.OptFld2 = RS.Fields("OF2").Value
            udtMasterAcc.OptFld3 = RS.Fields("OF3").Value
            udtMasterAcc.OptFld4 = RS.Fields("OF4").Value
            udtMasterAcc.OptFld5 = RS.Fields("OF5").Value
            udtMasterAcc.OptFld6 = RS.Fields("OF6").Value
            udtMasterAcc.OptFld7 = RS.Fields("OF7").Value
            udtMasterAcc.OptFld8 = RS.Fields("OF8").Value
            udtMasterAcc.OptFld9 = RS.Fields("OF9").Value
            udtMasterAcc.OptFld10 = RS.Fields("OF10").Value

        End If
        ' From here, an error while building the single multi-currency opening row jumps past it.
        ' The row carries the opening balance and its DRCR side under the fixed currency code
        ' 1391.
        On Error GoTo IgnoreMultiCurr
        Dim i As Integer = 0
        ' ReDim Preserve to index 1 creates two elements. Only index 0 is filled, and it receives
        ' the bill references below.
        ReDim Preserve udtMasterAcc.OpnInfoMultiCurr(i + 1)
        udtMasterAcc.OpnInfoMultiCurr(i).SrNo = i
        udtMasterAcc.OpnInfoMultiCurr(i).MasterCode = 1391
        udtMasterAcc.OpnInfoMultiCurr(i).Currency = 1391
        udtMasterAcc.OpnInfoMultiCurr(i).OpBalCurr = udtMasterAcc.OpnBal
        udtMasterAcc.OpnInfoMultiCurr(i).OpBalRs = udtMasterAcc.OpnBal
        udtMasterAcc.OpnInfoMultiCurr(i).DC = udtMasterAcc.OpnBalDRCR

IgnoreMultiCurr:

        If ImportMasterOpening = False Then GoTo SaveMaster
        ' From here, any error jumps to the save, so the references built up to that point are
        ' kept and the account is still saved.
        On Error GoTo SaveMaster
        Dim RSRef As New ADODB.Recordset
        RSRef.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Tran3 rows with RecType 1 and Vchtype 1 are the account's opening bill references. They
        ' are copied only when a row exists and the account's group falls under a debtor or
        ' creditor group according to IsDebtorCreditor.
        RSRef.Open("Select * From Tran3 Where RecType=1 and Vchtype=1 and MasterCode1=" & P_RS.Fields("Code").Value & " Order by SrNo ", BusyConn, adOpenDynamic, adLockBatchOptimistic)
        If RSRef.RecordCount = 0 Then GoTo SaveMaster
        If IsDebtorCreditor(udtMasterAcc.UnderGrp) = False Then GoTo SaveMaster
        Dim i9 As Integer = 0
        Do While RSRef.EOF = False

            ReDim Preserve udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9 + 1)
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).SrNo = i9 + 1
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).Method = "New Ref."
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).MasterCode = 0
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).RefNo = RSRef.Fields("No").Value.ToString.Trim
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).Dated = RSRef.Fields("Date").Value
            ' The source sign is reversed. Value1 of -500 gives Amount 500, debit nature 1 and
            ' DebitAmt 500; Value1 of 300 gives Amount -300, credit nature 2 and CreditAmt 300.
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).Amount = RSRef.Fields("Value1").Value * (-1)
            If udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).Amount > 0 Then
                udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).DC_Nature = 1
                udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).DebitAmt = udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).Amount
            Else
                udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).DC_Nature = 2
                udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).CreditAmt = udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).Amount * (-1)
            End If
            ' The original bill amount is NewrefAmount made positive. When that is zero, it falls
            ' back to whichever of DebitAmt or CreditAmt is set.
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).OrgnalBillAmt = RSRef.Fields("NewrefAmount").Value
            If udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).OrgnalBillAmt < 0 Then udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).OrgnalBillAmt = udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).OrgnalBillAmt * (-1)
            If udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).OrgnalBillAmt = 0 And udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).DebitAmt > 0 Then
                udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).OrgnalBillAmt = udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).DebitAmt
            End If
            If udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).OrgnalBillAmt = 0 And udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).CreditAmt > 0 Then
                udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).OrgnalBillAmt = udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).CreditAmt
            End If

            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).DueDate = RSRef.Fields("DueDate").Value
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).MultiCur = 0
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).MiltiCurrAmt = 0
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).RefGrp = C_MS.MasterName2Code("Default", enm_Masters.RefGroup, 0)
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).Narration = RSRef.Fields("Narration").Value
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).RefCode = 0
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).AccountRow = 0
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).MultiCurrSrno = 0
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).DefaultAmtRS = RSRef.Fields("Value1").Value
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).CurrencyCode = 1391
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).CurrencyRate = 1
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).DefCurrencyAmt = RSRef.Fields("Value1").Value

            ' BrokerCode is stored as the salesman code without translation, and salesman 1 is
            ' enabled only when that code is positive.
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).SaleMan1 = RSRef.Fields("BrokerCode").Value
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).SaleMan2 = 0
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).SaleMan3 = 0
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).SaleManEnable1 = False
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).SaleManEnable2 = False
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).SaleManEnable3 = False
            If udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).SaleMan1 > 0 Then udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).SaleManEnable1 = True

            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).NepaliDate = ""
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).NepaliFY = ""
            udtMasterAcc.OpnInfoMultiCurr(0).AccRef(i9).RomanDated = RSRef.Fields("Date").Value

            i9 = i9 + 1

            RSRef.MoveNext()
        Loop

SaveMaster:
        ' A zero group means the parent group could not be resolved, so the account is logged with
        ' a message and not saved.
        If udtMasterAcc.UnderGrp = 0 Then
            LastMsg = "Account Group Not Found"
        Else
            SaveMasterLogFile("Send To Den21")
            LastMsg = C_MC.SetAccountMaster(udtMasterAcc, DollarUserName)
            SaveMasterLogFile("Completed Den21")
        End If


' Reached from the ImportNewMasterOnly checks as well as after the save.
SaveLogParty:
        SaveLog("Account", udtMasterAcc.Name, LastMsg)
    End Sub

    ''' <summary>
    ''' Decides whether bill references are kept for a group by walking its parent chain in Master1
    ''' through DollarConn. Every group counts when non-party accounts keep bill-by-bill details.
    ''' Otherwise the walk succeeds on reaching 116, 117 or 121 and fails when a code has no row;
    ''' for example, group 900 under 117 matches on the second pass. After 999 steps without a
    ''' result, the default False is returned.
    ''' </summary>
    Public Function IsDebtorCreditor(ByVal P_GrpCode As Long) As Boolean
        On Error Resume Next
        Dim i As Integer
        Dim RSConfig As New ADODB.Recordset


        If UdtActConfig.udtAccountBillByBillConfigDet.MaintainNonPartyAccBillByBill Then
            IsDebtorCreditor = True
            Exit Function
        End If

        For i = 1 To 999
            If P_GrpCode = 116 Or P_GrpCode = 117 Or P_GrpCode = 121 Then
                IsDebtorCreditor = True
                Exit Function
            End If
            If RSConfig.State = ObjectStateEnum.adStateOpen Then RSConfig.Close()
            RSConfig.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' Each pass replaces P_GrpCode with the parent read from Master1. A group whose parent
            ' code has no Master1 row of its own ends the walk with False.
            RSConfig.Open("Select ParentGrp From Master1  Where Code=" & P_GrpCode & "", DollarConn, adOpenDynamic, adLockBatchOptimistic)
            If RSConfig.RecordCount = 0 Then
                IsDebtorCreditor = False
                Exit Function
            End If
            P_GrpCode = RSConfig.Fields("ParentGrp").Value.ToString
        Next

    End Function

    ''' <summary>
    ''' Copies an item group with the same checks and parent creation as AddAccountGroup, adding an
    ''' HSN code and a tax category. Errors are ignored statement by statement, so a failed field
    ''' keeps its default and the group is still saved.
    ''' </summary>
    Public Sub AddItemGroup(ByVal P_RS As ADODB.Recordset)
        On Error Resume Next
        Dim LastMsg As String
        Dim udtMasterItemGrp As New udtMasterItemGrp
        If ModifyExistingMaster Then
            udtMasterItemGrp.MasterCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)
        End If
        If udtMasterItemGrp.MasterCode > 0 And udtMasterItemGrp.MasterCode < 5000 Then Exit Sub
        Dim lastCode As Long
        If ModifyExistingMaster = False Then
            lastCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)

            If lastCode > 0 And lastCode < 5000 Then
                Exit Sub
            End If

        End If
        udtMasterItemGrp.Name = P_RS.Fields("Name").Value
        udtMasterItemGrp.AliasName = P_RS.Fields("Alias").Value

        If P_RS.Fields("ParentGrp").Value = 0 Then
            udtMasterItemGrp.PrimaryGrp = True
            udtMasterItemGrp.UnderGrp = 0
        Else

            udtMasterItemGrp.PrimaryGrp = False
            udtMasterItemGrp.UnderGrp = CreateMasterAuto(P_RS.Fields("ParentGrp").Value, BusyMasterTypeEnum.ItemGroups)
        End If
        ' The HSN and tax category flags follow the data: a non-empty C2 sets SpcHSNCode, and a
        ' positive tax category code sets SpcTaxCate.
        udtMasterItemGrp.HSNCode = P_RS.Fields("C2").Value
        udtMasterItemGrp.TaxCate = CreateMasterAuto(P_RS.Fields("CM5").Value, BusyMasterTypeEnum.Tax_Rule)
        If Len(udtMasterItemGrp.HSNCode) > 0 Then
            udtMasterItemGrp.SpcHSNCode = True
        Else
            udtMasterItemGrp.SpcHSNCode = False
        End If

        If Val(udtMasterItemGrp.TaxCate) > 0 Then
            udtMasterItemGrp.SpcTaxCate = True
        Else
            udtMasterItemGrp.SpcTaxCate = False
        End If

        ' RoundOffNear is fixed at 1, and barcode support follows MaintainBarcode in the inventory
        ' configuration.
        udtMasterItemGrp.RoundOffNear = 1
        udtMasterItemGrp.EnableBCN = UdtInvConfig.udtInvParameterDet.MaintainBarcode

        LastMsg = C_MC.SetItemGrpMaster(udtMasterItemGrp, DollarUserName)

        SaveLog("Item Group", udtMasterItemGrp.Name, LastMsg)
    End Sub

    ''' <summary>
    ''' Copies a sale or purchase type, reading tax rates, posting accounts and invoice text from
    ''' the row. MasterType 13 selects SetSaleTypeMaster, and any other type selects
    ''' SetPurchaseTypeMaster.
    ''' </summary>
    Public Sub AddSaleType(ByVal P_RS As ADODB.Recordset)

        Dim LastMsg As String
        Dim udtMasterSalePurchaseType As New udtMasterSalePurchaseType
        If ModifyExistingMaster Then
            udtMasterSalePurchaseType.MasterCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)
        End If
        If udtMasterSalePurchaseType.MasterCode > 0 And udtMasterSalePurchaseType.MasterCode < 5000 Then Exit Sub
        Dim lastCode As Long
        If ModifyExistingMaster = False Then
            lastCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)

            If lastCode > 0 And lastCode < 5000 Then
                Exit Sub
            End If

        End If

        udtMasterSalePurchaseType.Name = P_RS.Fields("Name").Value
        udtMasterSalePurchaseType.CGST = P_RS.Fields("D1").Value
        udtMasterSalePurchaseType.SGST = P_RS.Fields("D4").Value

        ' IGST is taken from D1 only when SGST (D4) is zero; for D1 of 18 and D4 of 0, CGST and
        ' IGST are both 18.
        If udtMasterSalePurchaseType.SGST = 0 Then
            udtMasterSalePurchaseType.IGST = P_RS.Fields("D1").Value
        Else
            udtMasterSalePurchaseType.IGST = 0
        End If

        udtMasterSalePurchaseType.Cess = P_RS.Fields("D3").Value
        udtMasterSalePurchaseType.AdCess = P_RS.Fields("D5").Value
        udtMasterSalePurchaseType.Region = P_RS.Fields("I1").Value
        udtMasterSalePurchaseType.GoodsAcc = CreateMasterAuto(P_RS.Fields("CM1").Value, BusyMasterTypeEnum.Accounts)
        udtMasterSalePurchaseType.TaxAccCGST = CreateMasterAuto(P_RS.Fields("CM4").Value, BusyMasterTypeEnum.Accounts)
        udtMasterSalePurchaseType.TaxAccSGST = CreateMasterAuto(P_RS.Fields("CM7").Value, BusyMasterTypeEnum.Accounts)
        udtMasterSalePurchaseType.TaxAccIGST = CreateMasterAuto(P_RS.Fields("CM6").Value, BusyMasterTypeEnum.Accounts)

        udtMasterSalePurchaseType.TaxAccCess = CreateMasterAuto(P_RS.Fields("CM5").Value, BusyMasterTypeEnum.Accounts)
        udtMasterSalePurchaseType.TaxAccAddcess = CreateMasterAuto(P_RS.Fields("CM9").Value, BusyMasterTypeEnum.Accounts)
        ' A positive portal account (CM8) marks the type as e-commerce.
        udtMasterSalePurchaseType.PortalName = CreateMasterAuto(P_RS.Fields("CM8").Value, BusyMasterTypeEnum.Accounts)
        If udtMasterSalePurchaseType.PortalName > 0 Then
            udtMasterSalePurchaseType.SaleECom = True
        Else
            udtMasterSalePurchaseType.SaleECom = False
        End If
        ' One source text, C1, feeds both the heading (its last 30 characters) and the description
        ' (its first 50).
        udtMasterSalePurchaseType.InvHeading = Right(P_RS.Fields("C1").Value, 30)
        udtMasterSalePurchaseType.InvDescription = Left(P_RS.Fields("C1").Value, 50)
        udtMasterSalePurchaseType.CalTaxOn = P_RS.Fields("D2").Value
        udtMasterSalePurchaseType.TaxInclu = P_RS.Fields("B13").Value
        udtMasterSalePurchaseType.CalMRP = P_RS.Fields("B16").Value


        ' AccInfo is 1 when a goods account was obtained and 2 otherwise.
        If udtMasterSalePurchaseType.GoodsAcc > 0 Then
            udtMasterSalePurchaseType.AccInfo = 1
        Else
            udtMasterSalePurchaseType.AccInfo = 2
        End If
        ' B18 takes precedence over B26: B18 True gives 0, otherwise B26 True gives 3, and
        ' otherwise the result is 1.
        If P_RS.Fields("B18").Value = True Then
            udtMasterSalePurchaseType.TypeTrans = 0
        ElseIf P_RS.Fields("B26").Value = True Then
            udtMasterSalePurchaseType.TypeTrans = 3
        Else
            udtMasterSalePurchaseType.TypeTrans = 1
        End If

        udtMasterSalePurchaseType.AdjTaxInSale = P_RS.Fields("B23").Value
        ' The first true test wins: B3 gives 2, B2 gives 3, B6 gives 6, b28 gives 7, a positive D1
        ' gives 0, and anything else gives 1.
        If P_RS.Fields("B3").Value = True Then
            udtMasterSalePurchaseType.TaxType = 2
        ElseIf P_RS.Fields("B2").Value = True Then
            udtMasterSalePurchaseType.TaxType = 3
        ElseIf P_RS.Fields("B6").Value = True Then
            udtMasterSalePurchaseType.TaxType = 6
        ElseIf P_RS.Fields("b28").Value = True Then
            udtMasterSalePurchaseType.TaxType = 7
        ElseIf P_RS.Fields("b28").Value = True Then
            udtMasterSalePurchaseType.TaxType = 7
        ElseIf P_RS.Fields("D1").Value > 0 Then
            udtMasterSalePurchaseType.TaxType = 0
        Else
            udtMasterSalePurchaseType.TaxType = 1
        End If

        If P_RS.Fields("MasterType").Value = 13 Then
            LastMsg = C_MC.SetSaleTypeMaster(udtMasterSalePurchaseType, DollarUserName)
            SaveLog("Sale Type", udtMasterSalePurchaseType.Name, LastMsg)
        Else
            LastMsg = C_MC.SetPurchaseTypeMaster(udtMasterSalePurchaseType, DollarUserName)
            SaveLog("Purc. Type", udtMasterSalePurchaseType.Name, LastMsg)
        End If
    End Sub

    ''' <summary>
    ''' Records one outcome in two places: a parameterized insert into DollarTBSummary on MyAtConn
    ''' with the current FormID and RecType 1, and a fixed-width text line in UDT_LogArray. Errors
    ''' are ignored, so a failed insert still adds the text line, and a full array drops the line.
    ''' </summary>
    Public Sub SaveLog(ByVal MasterType, ByVal MasterName, ByVal Status)
        On Error Resume Next
        If Status = "" Then
            Status = "Blank"
        End If
        LastMasterStatus = Status
        ' LSet pads or cuts each value to a fixed width so the columns line up: "Item Unit"
        ' becomes 20 characters with trailing spaces, and a name longer than 40 characters is cut.
        Dim FormattedMasterType As String = LSet(MasterType, 20)
        Dim FormattedMasterName As String = LSet(MasterName, 40)

        Dim Cmd As New ADODB.Command
        Dim Affected As Object = Nothing
        Dim Params As Object = New Object() {FormID, CStr(MasterType), MasterName.ToString, Status.ToString}
        Cmd.ActiveConnection = MyAtConn
        Cmd.CommandText = "Insert Into DollarTBSummary  (FormID,RecType,C1,C2,CStatus) Values  (?,1,?,?,?)"
        ' Params fills the four placeholders in order, and -1 leaves the command options
        ' unspecified.
        Cmd.Execute(Affected, Params, -1)
        SaveStrInArray(FormattedMasterType & " ! " & FormattedMasterName & " ! " & Status)

    End Sub

    ''' <summary>
    ''' Stores a line at UDT_Row and advances it. An index past the end raises an error to the
    ''' caller, which SaveLog ignores.
    ''' </summary>
    Public Sub SaveStrInArray(ByVal Str As String)
        UDT_LogArray(UDT_Row) = Str
        UDT_Row = UDT_Row + 1

    End Sub

    ''' <summary>
    ''' Compacts the database file named in DollarConn_ConnectionString into a temporary file beside
    ''' the executable, through the MasterConfig passed in, which hides the module's C_MC. The path
    ''' is the second semicolon-separated part with "Data Source=" removed, so "Provider=P;Data
    ''' Source=D;..." yields "D". Errors are ignored.
    ''' </summary>
    Public Sub CompactDataBase(ByVal C_MC As MasterConfig)

        On Error Resume Next

        Dim strConn As String
        Dim ArrConnStr() As String
        ArrConnStr = Split(DollarConn_ConnectionString, ";")
        strConn = ArrConnStr(1)
        strConn = strConn.Replace("Data Source=", "")
        Dim TempDB As String = Path.GetDirectoryName(Application.ExecutablePath) & "\" & "tempdb2023.dds"

        C_MC.CompactDatabase(strConn, TempDB, "<DATABASE_PASSWORD>")

    End Sub

End Module
