''' <summary>
''' Checks three shared lookups on fresh samples. A source code gives its name, or Nothing when
''' absent. A target name, even with an apostrophe, gives its code as a string. A dd-MM-yyyy date
''' becomes a #-delimited Jet literal.
''' </summary>
Public Class PublicvariablesTests
    Public Sub New()
        SampleCompanies.OpenFreshSamples()
    End Sub

    <Fact>
    Public Sub BusyMasterCode2NameReadsTheSourceName()
        Assert.Equal("Ram's Traders", BusyMasterCode2Name(1205))
        Assert.Null(BusyMasterCode2Name(99999))
    End Sub

    <Fact>
    Public Sub DollarMasterName2CodeFindsNamesWithApostrophes()
        DollarConn.Execute("Insert Into Master1 (Code, MasterType, Name) Values (5001, 2, 'Ram''s Traders')")
        Assert.Equal("5001", DollarMasterName2Code("Ram's Traders", 2))
        Assert.Null(DollarMasterName2Code("No Such Account", 2))
    End Sub

    <Fact>
    Public Sub GetDateQryStrDollarMarksJetDates()
        Assert.Equal("#05-Mar-2024#", GetDateQryStrDollar("05-03-2024"))
    End Sub
End Class
