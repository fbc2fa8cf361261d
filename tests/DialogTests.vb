''' <summary>
''' Checks two dialogs against fresh sample companies. FrmSelectedMaster should pre-tick the codes
''' held in SelectedMasterCodes and write the ticked codes back only on OK. FrmErrorList should list
''' only the rows of the current FormID that match its P_Type.
''' </summary>
Public Class DialogTests
    Public Sub New()
        SampleCompanies.OpenFreshSamples()
    End Sub

    <Fact>
    Public Sub FrmSelectedMasterKeepsTheGivenCodesAndReturnsTheTicked()
        SelectedMasterCodes = "1205,1207"
        Dim Dialog As New FrmSelectedMaster With {.Mastername = "Account Master", .MasterType = 2, .ParentMasterType = 1}
        Dialog.Show()
        Dim Ticked = From Row As ListViewItem In Dialog.ListMasters.CheckedItems Select CStr(Row.Tag)
        Assert.Equal({"1205", "1207"}, Ticked.OrderBy(Function(C) C).ToArray)
        ' Unticking a row and then pressing Cancel must leave the shared code list exactly as it
        ' was before the dialog opened.
        Dialog.ListMasters.Items.Cast(Of ListViewItem).First(Function(Row) Row.Tag = "1207").Checked = False
        Dialog.CmdCancel.PerformClick()
        Assert.Equal("1205,1207", SelectedMasterCodes)

        ' A new dialog reads the unchanged list again, so unticking 1207 and pressing OK leaves
        ' only 1205.
        Dialog = New FrmSelectedMaster With {.Mastername = "Account Master", .MasterType = 2, .ParentMasterType = 1}
        Dialog.Show()
        Dialog.ListMasters.Items.Cast(Of ListViewItem).First(Function(Row) Row.Tag = "1207").Checked = False
        Dialog.CmdOK.PerformClick()
        Assert.Equal("1205", SelectedMasterCodes)
    End Sub

    <Fact>
    Public Sub FrmErrorListShowsOnlyThisRunsRowsOfItsType()
        MyAtConn.Execute("Insert Into DollarTBSummary (FormID,RecType,C1,C2,CStatus) Values ('" & FormID & "',1,'Account','Cash','Sucess')")
        MyAtConn.Execute("Insert Into DollarTBSummary (FormID,RecType,C1,C2,CStatus) Values ('" & FormID & "',2,'Sale','01-04-2024','Sucess')")
        ' This row has another FormID and the second row has another RecType, so only Cash should
        ' be listed for P_Type 1.
        MyAtConn.Execute("Insert Into DollarTBSummary (FormID,RecType,C1,C2,CStatus) Values ('an earlier run',1,'Account','Bank','Sucess')")
        Dim List As New FrmErrorList With {.P_Type = 1}
        List.Show()
        Assert.Equal({"Cash"}, (From Row As ListViewItem In List.ListLog.Items Select Row.SubItems(1).Text).ToArray)
    End Sub
End Class
