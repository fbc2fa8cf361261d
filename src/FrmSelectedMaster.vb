''' <summary>
''' Lets the user tick masters of one type in the source company. The caller puts the codes
''' chosen before in SelectedMasterCodes (comma-separated) and sets Mastername, ParentMasterType
''' and MasterType before ShowDialog; OK writes the ticked codes back to SelectedMasterCodes,
''' Cancel leaves it as it was.
''' </summary>
Public Class FrmSelectedMaster
    Public Mastername As String
    Public MasterType As Integer
    ''' <summary>The type of the masters' parents; 0 shows no parent column.</summary>
    Public ParentMasterType As Integer

    ''' <summary>
    ''' The default instance is shown again for each button, so the list is filled each time the
    ''' dialog appears rather than once on Load.
    ''' </summary>
    Private Sub FrmSelectedMaster_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then LoadMasters()
    End Sub

    Private Sub LoadMasters()
        Me.Text = "Select " & Mastername
        ColParent.Width = If(ParentMasterType <> 0, 180, 0)
        Dim Given As New List(Of String)
        For Each S As String In Split(SelectedMasterCodes & "", ",")
            If Trim(S) <> "" Then Given.Add(CStr(Val(S)))
        Next

        ListMasters.Items.Clear()
        Dim Cmd As New ADODB.Command
        Cmd.ActiveConnection = BusyConn
        Cmd.CommandText = "Select Code, Name, ParentGrp From Master1 Where MasterType = ? Order By Name"
        Dim Rs As ADODB.Recordset = Cmd.Execute(, New Object() {MasterType})
        Do Until Rs.EOF
            Dim Row As New ListViewItem(Rs("Name").Value.ToString)
            Row.Tag = CStr(Rs("Code").Value)
            If ParentMasterType <> 0 Then Row.SubItems.Add(BusyMasterCode2Name(Rs("ParentGrp").Value) & "")
            Row.Checked = Given.Contains(Row.Tag)
            ListMasters.Items.Add(Row)
            Rs.MoveNext()
        Loop
        Rs.Close()
    End Sub

    Private Sub CmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOK.Click
        Dim Codes As New List(Of String)
        For Each Row As ListViewItem In ListMasters.CheckedItems
            Codes.Add(Row.Tag)
        Next
        SelectedMasterCodes = String.Join(",", Codes)
        Me.Close()
    End Sub
End Class
