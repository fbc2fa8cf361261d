Imports System.Windows.Forms
Imports Mono.Data.Sqlite

Public Class FrmImportVouchersTests
    ''' <summary>
    ''' Each test gets its own fresh copies of the sample databases, because xUnit builds a new
    ''' instance of the class per test. OpenFreshSamples also points the program's settings and
    ''' connections at this folder, so the form and Value read and write the same files.
    ''' </summary>
    Private ReadOnly Folder As String = SampleCompanies.OpenFreshSamples()

    ''' <summary>Runs the voucher import through the form as the start builds it.</summary>
    Private Sub Import(ByVal Day As String, ByVal LastDay As String, ByVal Overwrite As Boolean, ByVal ParamArray Boxes() As String)
        ' Show raises the form's Load before the fields are filled. Each name in Boxes is searched
        ' for through nested containers, and Find(...)(0) throws if no control has that name, so a
        ' misspelled box fails the test.
        Dim Frm As New FrmImportVouchers
        Frm.Show()
        Frm.txtStartDate.Text = Day
        Frm.txtEndDate.Text = LastDay
        ' The two calls in SecondRunSkipsOrOverwrites show what this button does: True replaces a
        ' voucher imported earlier, and False leaves it unchanged.
        Frm.RadioButton1.Checked = Overwrite
        For Each Box In Boxes
            CType(Frm.Controls.Find(Box, True)(0), CheckBox).Checked = True
        Next
        ' PerformClick runs the save handler at once, so the import is finished before Import
        ' returns and the asserts read its result.
        Frm.CmdSave.PerformClick()
    End Sub

    ''' <summary>The first value the query gives on the sample database File.</summary>
    Private Function Value(ByVal File As String, ByVal Sql As String) As Object
        ' Value opens a new SQLite connection on every call, so it sees whatever the form has
        ' already committed. ExecuteScalar gives the first column of the first row, or Nothing
        ' when there is no row, and the Insert and Update calls use it only for their effect.
        Using Conn As New SqliteConnection("Data Source=" & Path.Combine(Folder, File) & ";Version=3")
            Conn.Open()
            Using Cmd = Conn.CreateCommand()
                Cmd.CommandText = Sql
                Return Cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>How many target lines of RecType the voucher imported under ExternalVchId has.</summary>
    Private Function Lines(ByVal ExternalVchId As String, ByVal RecType As Integer) As Long
        ' Each Tran2 line is joined to its Tran1 header through VchCode and filtered by the
        ' header's ExternalVchId. SQLite returns Count(*) as a 64-bit integer, which is why the
        ' expected values are Long literals. The id is pasted into the SQL, so it must not contain
        ' an apostrophe.
        Return Value("target.db", "Select Count(*) From Tran2 Join Tran1 On Tran1.VchCode=Tran2.VchCode Where ExternalVchId='" & ExternalVchId & "' and RecType=" & RecType)
    End Function

    <Fact>
    Public Sub EachKindLandsInTheTargetWithItsLines()
        ' The range from the 1st to the 20th covers all four checked kinds, and each assert fixes
        ' the exact number of lines, of the given RecType, that one imported voucher carries.
        Import("01-04-2024", "20-04-2024", False, "CheckBoxInv1", "CheckBoxInv5", "CheckBoxInv6", "CheckBoxAcc6")
        Assert.Equal(2L, Lines("SRC/2/1/111", 2))
        Assert.Equal(4L, Lines("SRC/6/1/221", 2))
        Assert.Equal(3L, Lines("SRC/8/1/211", 2))
        Assert.Equal(2L, Lines("SRC/19/1/141", 1))
    End Sub

    <Fact>
    Public Sub DeliveryNoteSettlesOnlyItsOwnItemsJobsFirstInFirstOut()
        ' Purchase 111 becomes a material receipt (100 bolts, 50 sheets), sale 101 a delivery note
        ' of 10 bolts without an alternate quantity and 20 nuts, which have no job.
        Const Series As String = "Insert Into Master1 (Code, MasterType, Name, ParentGrp, I1, PrintName) Values "
        ' Each series is added to both companies, with I1 equal to the VchType set just below, so
        ' the re-typed source vouchers find a matching series in the target.
        Value("source.db", Series & "(2304, 23, 'S-Material Receipt', 0, 4, 'S-Material Receipt'), (2311, 23, 'S-Delivery Note', 0, 11, 'S-Delivery Note')")
        Value("target.db", Series & "(604, 23, 'Material Receipt', 0, 4, 'Material Receipt'), (611, 23, 'Delivery Note', 0, 11, 'Delivery Note')")
        Value("source.db", "Update Tran1 Set VchType=4, VchSeriesCode=2304 Where VchCode=111")
        Value("source.db", "Update Tran1 Set VchType=11, VchSeriesCode=2311 Where VchCode=101")
        Value("source.db", "Update Tran2 Set Value2=0 Where VchCode=101 and RecType=2 and SrNo=1")
        ' The 2nd to the 3rd takes in only the receipt and the note, and ChBoxFifoJob makes the
        ' import settle the note against the receipt's jobs.
        Import("02-04-2024", "03-04-2024", False, "CheckBoxInv3", "CheckBoxInv9", "ChBoxFifoJob")
        Const Open As String = "Select Sum(V1) From VchJobDetails Where MasterCode1="
        Const Item As String = "Select Code From Master1 Where MasterType=6 and Name="
        ' 100 bolts received less 10 delivered leaves 90 open. The sheets stay at 50 because the
        ' note carries none, and the 20 nuts have no job, so they reduce nothing. The inner query
        ' finds the item's target code by name, and the outer query sums V1 in toollog.db for that
        ' code.
        Assert.Equal(90.0, Value("toollog.db", Open & Value("target.db", Item & "'Steel Bolt'")))
        Assert.Equal(50.0, Value("toollog.db", Open & Value("target.db", Item & "'Iron Sheet'")))
    End Sub

    <Fact>
    Public Sub MissingMaterialCentresAreCreatedFromTheRightColumn()
        ' Production in Second Godown, then a transfer from a new centre to it; the target has neither.
        Value("source.db", "Insert Into Master1 (Code, MasterType, Name, ParentGrp, B1, PrintName) Values (1713, 11, 'Packing Floor', 0, 1, 'Packing Floor')")
        ' Both vouchers now name their centre in source MasterCode1. Packing Floor, code 1713,
        ' exists only in the source.
        Value("source.db", "Update Tran1 Set MasterCode1=1712 Where VchCode=221")
        Value("source.db", "Update Tran1 Set MasterCode1=1713 Where VchCode=201")
        Import("06-04-2024", "07-04-2024", False, "CheckBoxInv4", "CheckBoxInv5")
        Const Centre As String = "Select Code From Master1 Where MasterType=11 and Name="
        ' The production's source centre must land in target MasterCode2. For the transfer, the
        ' source MasterCode1 centre lands in MasterCode2 and Second Godown lands in MasterCode1.
        ' Each side is looked up by name in the target.
        Assert.Equal(Value("target.db", Centre & "'Second Godown'"), Value("target.db", "Select MasterCode2 From Tran1 Where ExternalVchId='SRC/6/1/221'"))
        Assert.Equal(Value("target.db", Centre & "'Packing Floor'"), Value("target.db", "Select MasterCode2 From Tran1 Where ExternalVchId='SRC/5/1/201'"))
        Assert.Equal(Value("target.db", Centre & "'Second Godown'"), Value("target.db", "Select MasterCode1 From Tran1 Where ExternalVchId='SRC/5/1/201'"))
    End Sub

    <Fact>
    Public Sub ProductionWithoutBomLandsWhenItemsKeepTheirOwnCentres()
        ' Voucher 221 on the 6th brings the BOM and its items; 222 on the 17th names no BOM.
        Value("target.db", "Update Config Set Value='1' Where Name='EnableItemLevelMC'")
        ' With item-level centres switched on in the target, voucher 222 loses its BOM reference
        ' and must still arrive with all 4 lines.
        Value("source.db", "Update Tran1 Set MasterCode2=0 Where VchCode=222")
        Import("06-04-2024", "17-04-2024", False, "CheckBoxInv5")
        Assert.Equal(4L, Lines("SRC/6/2/222", 2))
    End Sub

    <Fact>
    Public Sub SecondRunSkipsOrOverwrites()
        ' The first run imports the voucher, and its amount is then changed by hand to 1 so the
        ' next two runs can be told apart.
        Const Amount As String = "Select VchAmtBaseCur From Tran1 Where ExternalVchId='SRC/2/1/111'"
        Import("02-04-2024", "02-04-2024", False, "CheckBoxInv1")
        Dim Imported = Value("target.db", Amount)
        Value("target.db", "Update Tran1 Set VchAmtBaseCur=1 Where ExternalVchId='SRC/2/1/111'")
        ' The program's connections are reopened before each later run, the same way
        ' OpenFreshSamples opened them before the first.
        StartModule.OpenConnections()
        Import("02-04-2024", "02-04-2024", False, "CheckBoxInv1")
        ' Without overwrite, the existing voucher is skipped and keeps the hand-set 1.
        Assert.Equal(1.0, Value("target.db", Amount))
        StartModule.OpenConnections()
        Import("02-04-2024", "02-04-2024", True, "CheckBoxInv1")
        ' With overwrite, the imported amount comes back and the count stays at 1, so the voucher
        ' is replaced rather than added twice.
        Assert.Equal(Imported, Value("target.db", Amount))
        Assert.Equal(1L, Value("target.db", "Select Count(*) From Tran1 Where ExternalVchId='SRC/2/1/111'"))
    End Sub

    <Fact>
    Public Sub VoucherOfSeriesTheTargetLacksIsLoggedNotSaved()
        Import("14-04-2024", "14-04-2024", False, "CheckBoxOrd1")
        Assert.Equal(0L, Value("target.db", "Select Count(*) From Tran1 Where ExternalVchId Like 'SRC/12/%'"))
        ' FormID is the program's shared form id. The expected text, including its double space,
        ' must match the logged CStatus exactly.
        Assert.Equal("Voucher Series Not Found  (Name : Sales Order)", Value("toollog.db", "Select CStatus From DollarTBSummary Where RecType=2 and FormID='" & FormID & "'"))
    End Sub
End Class
