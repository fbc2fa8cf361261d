Imports System.Windows.Forms
Imports Mono.Data.Sqlite

Public Class FrmImportVouchersTests
    Private ReadOnly Folder As String = SampleCompanies.OpenFreshSamples()

    ''' <summary>Runs the voucher import through the form as the start builds it.</summary>
    Private Sub Import(ByVal Day As String, ByVal LastDay As String, ByVal Overwrite As Boolean, ByVal ParamArray Boxes() As String)
        Dim Frm As New FrmImportVouchers
        Frm.Show()
        Frm.txtStartDate.Text = Day
        Frm.txtEndDate.Text = LastDay
        Frm.RadioButton1.Checked = Overwrite
        For Each Box In Boxes
            CType(Frm.Controls.Find(Box, True)(0), CheckBox).Checked = True
        Next
        Frm.CmdSave.PerformClick()
    End Sub

    ''' <summary>The first value the query gives on the sample database File.</summary>
    Private Function Value(ByVal File As String, ByVal Sql As String) As Object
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
        Return Value("target.db", "Select Count(*) From Tran2 Join Tran1 On Tran1.VchCode=Tran2.VchCode Where ExternalVchId='" & ExternalVchId & "' and RecType=" & RecType)
    End Function

    <Fact>
    Public Sub EachKindLandsInTheTargetWithItsLines()
        Import("01-04-2024", "20-04-2024", False, "CheckBoxInv1", "CheckBoxInv5", "CheckBoxInv6", "CheckBoxAcc6")
        Assert.Equal(2L, Lines("SRC/2/1/111", 2))
        Assert.Equal(4L, Lines("SRC/6/1/221", 2))
        Assert.Equal(3L, Lines("SRC/8/1/211", 2))
        Assert.Equal(2L, Lines("SRC/19/1/141", 1))
    End Sub

    <Fact>
    Public Sub SecondRunSkipsOrOverwrites()
        Const Amount As String = "Select VchAmtBaseCur From Tran1 Where ExternalVchId='SRC/2/1/111'"
        Import("02-04-2024", "02-04-2024", False, "CheckBoxInv1")
        Dim Imported = Value("target.db", Amount)
        Value("target.db", "Update Tran1 Set VchAmtBaseCur=1 Where ExternalVchId='SRC/2/1/111'")
        StartModule.OpenConnections()
        Import("02-04-2024", "02-04-2024", False, "CheckBoxInv1")
        Assert.Equal(1.0, Value("target.db", Amount))
        StartModule.OpenConnections()
        Import("02-04-2024", "02-04-2024", True, "CheckBoxInv1")
        Assert.Equal(Imported, Value("target.db", Amount))
        Assert.Equal(1L, Value("target.db", "Select Count(*) From Tran1 Where ExternalVchId='SRC/2/1/111'"))
    End Sub

    <Fact>
    Public Sub VoucherOfSeriesTheTargetLacksIsLoggedNotSaved()
        Import("14-04-2024", "14-04-2024", False, "CheckBoxOrd1")
        Assert.Equal(0L, Value("target.db", "Select Count(*) From Tran1 Where ExternalVchId Like 'SRC/12/%'"))
        Assert.Equal("Voucher Series Not Found  (Name : Sales Order)", Value("toollog.db", "Select CStatus From DollarTBSummary Where RecType=2 and FormID='" & FormID & "'"))
    End Sub
End Class
