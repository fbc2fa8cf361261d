''' <summary>
''' Tests that copy source masters into the target. CreateMasterAuto takes a source code and
''' MasterType, brings along the group, unit and tax category the master needs, and returns the new
''' target code, or 0 when nothing was saved. InitMasterUdt imports one source Master1 recordset,
''' and the shared ModifyExistingMaster flag decides whether a master already in the target is
''' updated or only logged. Each test starts on fresh samples with the add-on activated and the flag
''' reset to False. Codes above 5000 mark masters created by the import. Target and Source read
''' through the program's own target and source connections, and LogCount counts log rows by master
''' name.
''' </summary>
Public Class MasterCreateModuleTests
    Public Sub New()
        SampleCompanies.OpenFreshSamples()
        Assert.Equal("Sucess", New DEN21.MasterConfig().ActivateAddOn(DollarConn_ConnectionString, DollarDBConn_ConnectionString, "Acc_Model"))
        ModifyExistingMaster = False
    End Sub

    Private Function Target(ByVal Sql As String) As Object
        Dim RS As New ADODB.Recordset
        RS.Open(Sql, DollarConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        ' Nothing when there is no row lets tests assert that a master is absent.
        If RS.EOF Then Return Nothing
        Return RS.Fields(0).Value
    End Function

    Private Function Source(ByVal Code As Long) As ADODB.Recordset
        Source = New ADODB.Recordset
        Source.Open("Select * From Master1 Where Code=" & Code, BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
    End Function

    Private Function LogCount(ByVal Name As String) As Long
        ' Apostrophes in the name are doubled so names like Ram's Traders still match.
        Dim RS = MyAtConn.Execute("Select Count(*) From DollarTBSummary Where RecType=1 and FormID='" & FormID & "' and C2='" & Name.Replace("'", "''") & "'")
        Return CLng(RS.Fields(0).Value)
    End Function

    <Fact>
    Public Sub CreateMasterAutoBringsTheAccountsGroupOnce()
        Dim Code = CreateMasterAuto(1205, 2)
        Dim GroupCode = Target("Select Code From Master1 Where MasterType=1 and Name='Delhi Debtors'")
        ' The account and its group Delhi Debtors are both new. The group hangs under the target's
        ' existing group 117.
        Assert.True(Code > 5000)
        Assert.True(GroupCode > 5000)
        Assert.Equal(GroupCode, Target("Select ParentGrp From Master1 Where Code=" & Code))
        Assert.Equal(117L, CLng(Target("Select ParentGrp From Master1 Where Code=" & GroupCode)))
        ' A second call finds the account already present: it returns the same code, creates no
        ' second row and adds no second log entry.
        Assert.Equal(Code, CreateMasterAuto(1205, 2))
        Assert.Equal(1L, CLng(Target("Select Count(*) From Master1 Where Name='Ram''s Traders'")))
        Assert.Equal(1L, LogCount("Ram's Traders"))
    End Sub

    <Fact>
    Public Sub AnItemBringsItsGroupUnitAndTaxCategory()
        Dim Code = CreateMasterAuto(1401, 6)
        Assert.True(Code > 5000)
        ' Each entry completes the MasterType filter with a type number and a name.
        For Each Kind In {"5 and Name='Hardware'", "8 and Name='Pcs'", "25 and Name='GST 18%'"}
            Assert.True(CLng(Target("Select Code From Master1 Where MasterType=" & Kind)) > 5000, Kind)
        Next
        Assert.Equal(Target("Select Code From Master1 Where MasterType=5 and Name='Hardware'"), Target("Select ParentGrp From Master1 Where Code=" & Code))
    End Sub

    <Fact>
    Public Sub CreateMasterAutoGivesTheCodeOfTheMasterItSaved()
        ' Critical levels at two material centres; the item's support rows also fill its price list.
        BusyConn.Execute("Insert Into MasterSupport (MasterCode, MasterType, SrNo, I1, CM1, D1) Values (1402, 6, 1, 901, 1711, 5)")
        BusyConn.Execute("Insert Into MasterSupport (MasterCode, MasterType, SrNo, I1, CM1, D1) Values (1402, 6, 2, 902, 1711, 6)")
        Dim Code = CreateMasterAuto(1402, 6)
        Assert.True(Code > 5000)
        Assert.Equal(Code, CLng(Target("Select Code From Master1 Where MasterType=6 and Name='Steel Nut'")))

        ' States are not imported: a missing one gives 0, not the code of the master saved last.
        DollarConn.Execute("Delete From Master1 Where MasterType=56 and Name='Delhi'")
        ' Type 56 is not imported, so with Delhi removed from the target the call gives 0.
        Assert.Equal(0L, CreateMasterAuto(2211, 56))
    End Sub

    <Fact>
    Public Sub AnItemNotSavedGivesNoCodeThoughItsUnitsWereCreated()
        ' No group: the units and tax category are created, the item is not.
        BusyConn.Execute("Update Master1 Set ParentGrp = 0 Where Code = 1402")
        ' The unit and tax category are created before the group check, so Pcs exists even though
        ' the item fails.
        Assert.Equal(0L, CreateMasterAuto(1402, 6))
        Assert.Equal("Item Group Not Found", LastMasterStatus)
        Assert.True(CLng(Target("Select Code From Master1 Where MasterType=8 and Name='Pcs'")) > 5000)

        ' A null field read after the units were created stops the item.
        BusyConn.Execute("Update Master1 Set B31 = Null Where Code = 1401")
        ' Target returns Nothing, so Assert.Null proves Steel Bolt was not written.
        Assert.Equal(0L, CreateMasterAuto(1401, 6))
        Assert.Null(Target("Select Code From Master1 Where MasterType=6 and Name='Steel Bolt'"))
    End Sub

    <Fact>
    Public Sub MastersOfTheTargetProgramAreLeftAlone()
        ModifyExistingMaster = True
        InitMasterUdt(1, Source(1117))
        ' Source master 1117 corresponds to the target's own code 117. Even when modifying, it
        ' keeps ParentGrp 102 and writes no log row.
        Assert.Equal(102L, CLng(Target("Select ParentGrp From Master1 Where Code=117")))
        Assert.Equal(0L, LogCount("Sundry Debtors"))
    End Sub

    <Fact>
    Public Sub ImportedMastersAreUpdatedOnlyWhenModifying()
        Dim Code = CreateMasterAuto(1205, 2)
        BusyConn.Execute("Update Master1 Set Alias='RT-2' Where Code=1205")
        InitMasterUdt(2, Source(1205))
        ' Without modifying, the target keeps alias RT, the log gains a second row and the status
        ' explains why.
        Assert.Equal("RT", Target("Select Alias From Master1 Where Code=" & Code))
        Assert.Equal(2L, LogCount("Ram's Traders"))
        Assert.Equal("Master Name Already Exist", LastMasterStatus)

        ModifyExistingMaster = True
        InitMasterUdt(2, Source(1205))
        ' With modifying on, the new alias replaces the old one on the same row instead of adding
        ' a duplicate.
        Assert.Equal("RT-2", Target("Select Alias From Master1 Where Code=" & Code))
        Assert.Equal(1L, CLng(Target("Select Count(*) From Master1 Where Name='Ram''s Traders'")))
    End Sub
End Class
