Imports System.Windows.Forms
Imports System.Xml.Linq

''' <summary>
''' Drives FrmImportMasters as the start builds and shows it, on fresh sample companies.
''' </summary>
Public Class FrmImportMastersTests
    Implements IDisposable
    Private ReadOnly Folder As String
    ''' <summary>
    ''' The form is built in a field initializer, which runs before the constructor body, so it
    ''' exists before the samples are opened; it is shown only after they are.
    ''' </summary>
    Private ReadOnly Form As New FrmImportMasters

    Public Sub New()
        ' The trailing separator lets each test append a bare file name such as Master.xml or
        ' DayBook.xml. xUnit builds a new instance for every test, so each test gets fresh samples
        ' and a fresh form, and Dispose runs after it.
        Folder = SampleCompanies.OpenFreshSamples() & Path.DirectorySeparatorChar
        Form.Show()
    End Sub

    ''' <summary>The screen's buttons set MasterCreateModule's import flags; other tests expect the default.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
        ImportNewMasterOnly = False
    End Sub

    ''' <summary>The AMOUNT of each VOUCHER's first ledger entry, by voucher type.</summary>
    Private Shared Function FirstAmounts(ByVal DayBook As XDocument, ByVal VchType As String) As Double()
        ' Vouchers come back in document order, so callers compare whole arrays in that order. A
        ' matching voucher with no ledger entry or no AMOUNT makes the query throw instead of
        ' being skipped.
        Return (From V In DayBook.Descendants("VOUCHER") Where V.@VCHTYPE = VchType
                Select CDbl(V.Element("LEDGERENTRIES.LIST").Element("AMOUNT").Value)).ToArray
    End Function

    ''' <summary>Ticks Boxes, exports the inventory vouchers between the dates with CmdSaveInvVoucher and reads DayBook.xml.</summary>
    Private Function ExportInvVouchers(ByVal StartDate As String, ByVal EndDate As String, ByVal ParamArray Boxes() As CheckBox) As XDocument
        ' Dates go in as dd-MM-yyyy text. Boxes are only ticked, never unticked. The XML is read
        ' from the same folder that the export was pointed at.
        Form.txtDataInvVCH.Text = Folder
        Form.txtStartDateInv.Text = StartDate
        Form.txtEndDateInv.Text = EndDate
        For Each Box In Boxes
            Box.Checked = True
        Next
        Form.CmdSaveInvVoucher.PerformClick()
        Return XDocument.Load(Folder & "DayBook.xml")
    End Function

    <Fact>
    Public Sub CmdSaveWritesTheTickedMastersWithParentsLessWhatTheSkipBoxesDrop()
        Form.txtDataDirectory.Text = Folder
        ' All four master boxes and both skip boxes are ticked, and the Tag stands in for two
        ' picked account codes.
        For Each Box In {Form.CheckBox1, Form.CheckBox2, Form.CheckBox3, Form.CheckBox4, Form.SkipACAlias, Form.SkipACOPBal}
            Box.Checked = True
        Next
        Form.Button2.Tag = "1205,1207"
        Form.CmdSave.PerformClick()

        Dim Xml = XDocument.Load(Folder & "Master.xml")
        Dim Entry = Function(Tag As String, Name As String) Xml.Descendants(Tag).Single(Function(E) E.@NAME = Name)
        Dim Names = Function(E As XElement) E.Element("NAME.LIST").Elements("NAME").Select(Function(N) N.Value).ToArray
        ' The group of the picked ledgers is written with its own parent even though the group
        ' itself was not picked.
        Assert.Equal("Sundry Debtors", Entry("GROUP", "Delhi Debtors").Element("PARENT").Value)
        Assert.Equal({"Delhi Debtors"}, Names(Entry("GROUP", "Delhi Debtors")))
        ' Exactly the two picked ledgers appear, in this order, and no others.
        Assert.Equal({"Ram s Traders", "Sharma Suppliers"}, Xml.Descendants("LEDGER").Select(Function(E) E.@NAME))
        Assert.Equal("Delhi Debtors", Entry("LEDGER", "Ram s Traders").Element("PARENT").Value)
        Assert.Equal({"Ram s Traders"}, Names(Entry("LEDGER", "Ram s Traders")))
        ' With only its name in the name list and no opening balance under any ledger, both skip
        ' boxes are shown to have taken effect for accounts.
        Assert.Empty(Xml.Descendants("OPENINGBALANCE").Where(Function(E) E.Parent.Name = "LEDGER"))
        Assert.Equal("Hardware", Entry("STOCKGROUP", "Hardware").@NAME)
        Dim Bolt = Entry("STOCKITEM", "Steel Bolt")
        ' The skip boxes touch ledgers only. The stock item keeps its alias as a second NAME,
        ' along with its opening quantity and value.
        Assert.Equal({"Steel Bolt", "SB-01"}, Names(Bolt))
        Assert.Equal({"Hardware", "Pcs", "200 Pcs", "-8000"}, {"PARENT", "BASEUNITS", "OPENINGBALANCE", "OPENINGVALUE"}.Select(Function(T) Bolt.Element(T).Value))
        ' The item's unit must be written earlier in the file than the item itself.
        Assert.Equal("Pcs", Bolt.ElementsBeforeSelf("UNIT").Single.@NAME)
    End Sub

    <Fact>
    Public Sub CmdSaveStopsWithFrmConfigNotMatchOnlyWhenMoreThanOneSettingDiffers()
        ' Sets two settings to 1 so that the dialog lists each of them as 0 against 1, giving the
        ' two differences that must stop the export.
        DollarConn.Execute("Update Config Set Value = '1' Where Name In ('EnableItemLevelMC', 'MaintainBarcode')")
        Form.txtDataDirectory.Text = Folder
        Form.CheckBox1.Checked = True
        Dim Listed As String() = Nothing
        WhenShown(Of FrmConfigNotMatch)(Sub(Dialog)
                                            Listed = (From Row As ListViewItem In Dialog.ListConfig.Items Select Row.Text & "=" & Row.SubItems(1).Text & "/" & Row.SubItems(2).Text).ToArray
                                            Dialog.CmdClose.PerformClick()
                                        End Sub)
        Form.CmdSave.PerformClick()
        ' Closing the dialog must also close the screen and leave Master.xml unwritten.
        Assert.Equal({"EnableItemLevelMC=0/1", "MaintainBarcode=0/1"}, Listed)
        Assert.True(Form.IsDisposed)
        Assert.False(File.Exists(Folder & "Master.xml"))

        ' With one setting back to 0, only one difference remains, and the export must go ahead
        ' and write Master.xml.
        DollarConn.Execute("Update Config Set Value = '0' Where Name = 'MaintainBarcode'")
        WhenShown(Of FrmConfigNotMatch)(Sub(Dialog) Dialog.CmdClose.PerformClick())
        ' The first form is disposed by now, so a new one is built, shown and driven in the same
        ' way.
        Using Again As New FrmImportMasters
            Again.Show()
            Again.txtDataDirectory.Text = Folder
            Again.CheckBox1.Checked = True
            Again.CmdSave.PerformClick()
        End Using
        Assert.True(File.Exists(Folder & "Master.xml"))
    End Sub

    <Fact>
    Public Sub CmdSaveInvVoucherWritesTheSalesPurchasesAndReturnsWithTheirAmounts()
        ' Covers all four inventory types for April. Sales and Debit Note lead with negative
        ' amounts; Purchase and Credit Note lead with positive ones.
        Dim DayBook = ExportInvVouchers("01-04-2024", "30-04-2024", Form.CheckSaleInv, Form.CheckPurcInv, Form.CheckSaleRtnInv, Form.CheckPurcRtnInv)
        Assert.Equal({-926.0, -2360.0}, FirstAmounts(DayBook, "Sales"))
        Assert.Equal({8080.0, 3150.0}, FirstAmounts(DayBook, "Purchase"))
        Assert.Equal({118.0, 472.0}, FirstAmounts(DayBook, "Credit Note"))
        Assert.Equal({-472.0, -295.0}, FirstAmounts(DayBook, "Debit Note"))
        Dim Sale = DayBook.Descendants("VOUCHER").First(Function(V) V.@VCHTYPE = "Sales")
        ' The party entry and the accounting allocations of the first sale must cancel out to
        ' exactly zero.
        Assert.Equal(0.0, Sale.Descendants("AMOUNT").Where(Function(A) A.Parent.Name = "LEDGERENTRIES.LIST" Or A.Parent.Name = "ACCOUNTINGALLOCATIONS.LIST").Sum(Function(A) CDbl(A.Value)))
        Assert.Equal({"Steel Bolt", "Steel Nut"}, Sale.Descendants("STOCKITEMNAME").Select(Function(N) N.Value))
        ' The bill allocation carries the same -926 as the party entry it sits under.
        Assert.Equal("-926", Sale.Element("LEDGERENTRIES.LIST").Element("BILLALLOCATIONS.LIST").Element("AMOUNT").Value)
    End Sub

    <Fact>
    Public Sub CmdSaveInvVoucherWritesEachPurchaseWithItsOwnPartyTaxesAndLedgers()
        ' Stored values of 40 and 10 on voucher 111 and 5 on voucher 112 are expected back as
        ' -80.00 and -20.00 on the first exported purchase and -5.00 on the second.
        BusyConn.Execute("Update GSTSummary Set AcessAmt = 40, SurchargeAmt = 10 Where VchCode = 111")
        BusyConn.Execute("Update GSTSummary Set SurchargeAmt = 5 Where VchCode = 112")
        BusyConn.Execute("Update Tran1 Set V3 = 1802 Where VchCode = 112")
        BusyConn.Execute("Update Tran1 Set CM6 = 0 Where VchCode = 111")
        BusyConn.Execute("Update Master1 Set Name = 'Lock Nut' Where Code = 1402")
        BusyConn.Execute("Delete From BillSettlement Where VchCode = 112")
        Dim Purchases = ExportInvVouchers("01-04-2024", "30-04-2024", Form.CheckPurcInv).Descendants("VOUCHER").ToArray
        ' Maps each ledger entry's name to its PREVINVTOTALNUM, or Nothing when that element is
        ' absent. A ledger named twice in one voucher would make ToDictionary throw.
        Dim Lines = Function(V As XElement) V.Elements("LEDGERENTRIES.LIST").ToDictionary(Function(E) E.Element("LEDGERNAME").Value, Function(E) E.Element("PREVINVTOTALNUM")?.Value)
        Assert.Equal({"-80.00", "-20.00"}, {Lines(Purchases(0))("Cess"), Lines(Purchases(0))("Add. Cess on GST Input")})
        Assert.Equal("-5.00", Lines(Purchases(1))("Add. Cess on GST Input"))
        ' Once voucher 112's bill settlement rows are deleted, the second purchase must not
        ' contain that text anywhere.
        Assert.DoesNotContain("Sharma", Purchases(1).ToString)
        Assert.All(Purchases(1).Elements("PLACEOFSUPPLY"), Sub(E) Assert.Equal("Maharashtra", E.Value))
        ' All allocations of the first purchase must go to the ledger named purchase. The second
        ' purchase must have a single allocation marked interstate.
        Assert.All(Purchases(0).Descendants("ACCOUNTINGALLOCATIONS.LIST"), Sub(A) Assert.Equal("purchase", A.Element("LEDGERNAME")?.Value))
        Assert.Equal("Interstate Sales Taxable", Purchases(1).Descendants("ACCOUNTINGALLOCATIONS.LIST").Single.Element("GSTOVRDNNATURE").Value)
    End Sub

    <Fact>
    Public Sub CmdSaveInvVoucherWritesInterstateReturnsWithTheirIgstAndBalanced()
        ' The range runs to the end of May so that later returns are included. Each tuple gives
        ' the voucher type, the voucher number and the expected IGST amount.
        Dim DayBook = ExportInvVouchers("01-04-2024", "31-05-2024", Form.CheckSaleRtnInv, Form.CheckPurcRtnInv)
        For Each Return_ In {("Credit Note", "2", -72.0), ("Credit Note", "3", -38.25), ("Debit Note", "2", 45.0), ("Debit Note", "3", 36.09)}
            Dim V = DayBook.Descendants("VOUCHER").Single(Function(E) E.@VCHTYPE = Return_.Item1 And E.Element("VOUCHERNUMBER").Value = Return_.Item2)
            Dim Amounts = V.Descendants.Where(Function(E) E.Name = "LEDGERENTRIES.LIST" Or E.Name = "ACCOUNTINGALLOCATIONS.LIST").ToLookup(Function(E) E.Element("LEDGERNAME").Value, Function(E) CDbl(E.Element("AMOUNT").Value))
            Assert.Equal({Return_.Item3}, Amounts("IGST"))
            ' The precision of 6 compares values rounded to six decimals, which absorbs
            ' floating-point error from adding amounts such as 36.09 and -38.25.
            Assert.Equal(0.0, Amounts.SelectMany(Function(A) A).Sum, 6)
            ' The first ledger entry must hold exactly one ISPARTYLEDGER element.
            Assert.Single(V.Element("LEDGERENTRIES.LIST").Elements("ISPARTYLEDGER"))
            Assert.All(V.Descendants("ACCOUNTINGALLOCATIONS.LIST"), Sub(A) Assert.Equal("Interstate Sales Taxable", A.Element("GSTOVRDNNATURE")?.Value))
        Next
    End Sub

    <Fact>
    Public Sub CmdSaveInvVoucherWritesAPurchaseReturnsNarrationWithoutAngleBracketsAndItsTaxInclusiveItemAsInterstate()
        ' Each angle bracket must turn into a space, so 'Nuts <5 mm> returned' becomes 'Nuts  5 mm
        ' returned' with doubled spaces, following the 'Being Bill No.2' line.
        BusyConn.Execute("Update Tran1 Set Narration1 = 'Nuts <5 mm> returned' Where VchCode = 132")
        ' After master 1812 is renamed to a tax-inclusive name, the single GST nature of the
        ' return is expected to be interstate.
        BusyConn.Execute("Update Master1 Set Name = 'I/GST-TaxIncl.' Where Code = 1812")
        BusyConn.Execute("Update Master1 Set Name = 'Lock Nut' Where Code = 1402")
        Dim Return_ = ExportInvVouchers("01-04-2024", "30-04-2024", Form.CheckPurcRtnInv).Descendants("VOUCHER").Single(Function(V) V.Element("VOUCHERNUMBER").Value = "2")
        Assert.Equal("Being Bill No.2" & vbLf & "Nuts  5 mm  returned", Return_.Element("NARRATION").Value)
        Assert.Equal("Lock Nut", Return_.Descendants("STOCKITEMNAME").Single.Value)
        Assert.Equal("Interstate Sales Taxable", Return_.Descendants("GSTOVRDNNATURE").Single.Value)
    End Sub

    <Fact>
    Public Sub CmdSaveAccVoucherWritesTheTickedTypesWithBalancedEntries()
        Form.txtDataACCVCH.Text = Folder
        Form.txtStartDate.Text = "01-04-2024"
        Form.txtEndDate.Text = "30-04-2024"
        For Each Box In {Form.VPayment, Form.VJournal, Form.CheckSaleAcc}
            Box.Checked = True
        Next
        Form.CmdSaveAccVoucher.PerformClick()

        Dim Vouchers = XDocument.Load(Folder & "DayBook.xml").Descendants("VOUCHER").ToArray
        Assert.Equal({"Payment", "Payment", "Journal", "Journal", "Sales", "Sales"}, Vouchers.Select(Function(V) V.@VCHTYPE))
        For Each V In Vouchers
            Assert.Equal(0.0, V.Descendants("AMOUNT").Sum(Function(A) CDbl(A.Value)), 6)
            Assert.All(V.Elements("LEDGERENTRIES.LIST"), Sub(L) Assert.Equal(CDbl(L.Element("AMOUNT").Value) < 0, L.Element("ISDEEMEDPOSITIVE").Value = "Yes"))
        Next
        Assert.Equal({"Ram s Traders", "Sales", "Freight Charges", "CGST Output", "SGST Output"}, Vouchers(4).Descendants("LEDGERNAME").Select(Function(N) N.Value))
    End Sub

    <Fact>
    Public Sub CmdSaveInvVoucherWritesReturnChargesAsPlainNumbers()
        ' Adds two rows with RecType 3 to vouchers 121 and 131, with amounts of 100 and -20. Each
        ' string supplies the first five column values.
        For Each Return_ In {"121, 3, '2024-04-09', '2024-04-09', '1'", "131, 10, '2024-04-11', '2024-04-11', '1'"}
            BusyConn.Execute("Insert Into Tran2 (VchCode, VchType, Date, Dated, VchNo, SrNo, RecType, TranType, MasterCode1, Value3, V3, V26) Values (" & Return_ & ", 1, 3, 2, 1601, 100, 100, 1)")
            BusyConn.Execute("Insert Into Tran2 (VchCode, VchType, Date, Dated, VchNo, SrNo, RecType, TranType, MasterCode1, Value3, V3, V26) Values (" & Return_ & ", 2, 3, 2, 1602, -20, -20, 1)")
        Next
        Dim Vouchers = ExportInvVouchers("01-04-2024", "30-04-2024", Form.CheckSaleRtnInv, Form.CheckPurcRtnInv).Descendants("VOUCHER").Where(Function(E) E.Element("VOUCHERNUMBER").Value = "1")
        ' Every amount-like element of the number-1 returns must parse as an invariant-culture
        ' number. A failing value is shown in the assertion message.
        Assert.All(Vouchers.Descendants.Where(Function(E) {"AMOUNT", "VATEXPAMOUNT", "PREVAMOUNT", "PREVINVTOTALAMT"}.Contains(E.Name.LocalName)), Sub(E) Assert.True(Double.TryParse(E.Value, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Nothing), E.Value))
        Dim V = Vouchers.Single(Function(E) E.@VCHTYPE = "Credit Note")
        Dim Charge = Function(Name As String) V.Elements("LEDGERENTRIES.LIST").First(Function(L) L.Element("LEDGERNAME").Value = Name)
        ' The charge stored as 100 is expected as -100.00 and deemed positive. The one stored as
        ' -20 is expected as 20.00 and not deemed positive.
        Assert.Equal({"-100.00", "Yes"}, {"AMOUNT", "ISDEEMEDPOSITIVE"}.Select(Function(T) Charge("Freight").Element(T).Value))
        Assert.Equal({"20.00", "No"}, {"AMOUNT", "ISDEEMEDPOSITIVE"}.Select(Function(T) Charge("Discount").Element(T).Value))
    End Sub

    <Fact>
    Public Sub CmdSaveInvVoucherEndsWithNoPurchasesOrReturnsForADateItCannotRead()
        ' The start date uses dots. The screen must close, and DayBook.xml must still be written,
        ' but with no voucher in it.
        Dim DayBook = ExportInvVouchers("01.04.2024", "30-04-2024", Form.CheckPurcInv, Form.CheckSaleRtnInv, Form.CheckPurcRtnInv)
        Assert.True(Form.IsDisposed)
        Assert.Empty(DayBook.Descendants("VOUCHER"))
    End Sub

    <Fact>
    Public Sub CmdMismatchLogsHowTheBusyAndDollarSampleMastersDiffer()
        ' The log is expected to show Account Group lines setting ParentGrp 102 against 103, and
        ' the two PrintNames against each other.
        DollarConn.Execute("Insert Into Master1 (Code, MasterType, Name, ParentGrp, PrintName) Values (6001, 1, 'Busy', 102, 'Busy')")
        DollarConn.Execute("Insert Into Master1 (Code, MasterType, Name, ParentGrp, PrintName) Values (6002, 1, 'Dollar', 103, 'Dollar')")
        ' The log sits beside the test assembly. Deleting it first keeps lines from an earlier run
        ' from passing the checks, and File.Delete does not throw when the file is missing.
        Dim Log = Path.Combine(Path.GetDirectoryName(GetType(FrmImportMasters).Assembly.Location), "Compare_Master_Log.txt")
        File.Delete(Log)
        ' OnKeyDown is protected, so it is called through reflection; Invoke still dispatches to
        ' the form's override. The test presses F7 eleven times before using CmdMismatch.
        For Press = 1 To 11
            GetType(Form).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Form, {New KeyEventArgs(Keys.F7)})
        Next
        Form.CheckBox1.Checked = True
        Form.CmdMismatch.PerformClick()

        Dim Lines = File.ReadAllLines(Log)
        Assert.Contains(Lines, Function(L) L.StartsWith("Account Group") And L.Contains("ParentGrp   |    102   |     103"))
        Assert.Contains(Lines, Function(L) L.StartsWith("Account Group") And L.Contains("PrintName   |    Busy   |     Dollar"))
    End Sub

    <Fact>
    Public Sub StateNamesAreGivenInTheTargetsSpelling()
        ' Odisha is expected unchanged, while Daman and Diu comes out under the longer combined
        ' name, in voucher order.
        BusyConn.Execute("Update Master1 Set Name = 'Odisha' Where Code = 2211")
        BusyConn.Execute("Update Master1 Set Name = 'Daman and Diu' Where Code = 2213")
        Dim DayBook = ExportInvVouchers("01-04-2024", "30-04-2024", Form.CheckPurcInv)
        Assert.Equal({"Odisha", "Dadra and Nagar Haveli And Daman and Diu"}, DayBook.Descendants("STATENAME").Select(Function(N) N.Value))
    End Sub

    <Fact>
    Public Sub XmlMasterWritesEachLedgerWithItsNameAsAnAttribute()
        ' XML_Master is private, so it is called through reflection with the output path, and no
        ' box is ticked first.
        GetType(FrmImportMasters).GetMethod("XML_Master", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Form, {Folder & "Master.xml"})
        Dim Ledger = XDocument.Load(Folder & "Master.xml").Descendants("TALLYMESSAGE").Single.Element("LEDGER")
        Assert.Equal("I/GST-ItemWise", Ledger.@NAME)
        ' The ledger's name must be its NAME attribute, and its audit-id list must carry TYPE
        ' Number with the single value -1.
        Assert.Equal({"Number", "-1"}, {Ledger.Element("OLDAUDITENTRYIDS.LIST").@TYPE, Ledger.Element("OLDAUDITENTRYIDS.LIST").Element("OLDAUDITENTRYIDS").Value})
    End Sub

    <Fact>
    Public Sub PickedMastersAreKeptInTheButtonsTag()
        ' The tag already holds 1205. The dialog ticks 1207 and presses OK, after which the tag
        ' must list both codes, the old one first.
        Form.Button2.Tag = "1205"
        Form.CheckBox2.Checked = True
        Form.ListACC.SelectedItem = "Selected Master"
        WhenShown(Of FrmSelectedMaster)(Sub(Dialog)
                                            Dialog.ListMasters.Items.Cast(Of ListViewItem).First(Function(Row) Row.Tag = "1207").Checked = True
                                            Dialog.CmdOK.PerformClick()
                                        End Sub)
        Form.Button2.PerformClick()
        Assert.Equal("1205,1207", Form.Button2.Tag)
    End Sub

    <Fact>
    Public Sub LoadMastersFromBusyPutsATypesMastersIntoTheTarget()
        ' Activation opens Target.Conn, and the expected result uses the spelling the code
        ' returns. Without activation, every Target statement throws InvalidOperationException.
        Assert.Equal("Sucess", New DEN21.MasterConfig().ActivateAddOn(DollarConn_ConnectionString, DollarDBConn_ConnectionString, "Acc_Model"))
        Form.LoadMastersFromBusy(BusyMasterTypeEnum.Items, "Item")

        ' Joins Master1 to itself to turn each item's ParentGrp and CM1 into group and unit names,
        ' sorted by item name.
        Dim Items = DollarConn.Execute("Select Item.Name, Grp.Name, Unit.Name From Master1 Item, Master1 Grp, Master1 Unit Where Item.MasterType = 6 and Grp.Code = Item.ParentGrp and Unit.Code = Item.CM1 Order By Item.Name")
        Dim Found As New List(Of String)
        Do Until Items.EOF
            Found.Add(Items.Fields(0).Value & "/" & Items.Fields(1).Value & "/" & Items.Fields(2).Value)
            Items.MoveNext()
        Loop
        ' Four items are expected, each with its group and unit, in name order.
        Assert.Equal({"Iron Sheet/Hardware/Kgs", "Steel Bolt/Hardware/Pcs", "Steel Nut/Hardware/Pcs", "Widget/Finished Goods/Pcs"}, Found)
    End Sub
End Class
