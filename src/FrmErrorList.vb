''' <summary>
''' Shows this run's log: the DollarTBSummary rows written under FormID whose RecType is P_Type
''' (1 masters, 2 vouchers).
''' </summary>
Public Class FrmErrorList
    Public P_Type As Integer

    Private Sub FrmErrorList_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then LoadLog()
    End Sub

    Private Sub LoadLog()
        ListLog.Items.Clear()
        ListLog.Columns.Clear()
        ' Masters are logged as type, name and status; vouchers as type, date, number and status.
        If P_Type = 1 Then
            Me.Text = "Masters Import Log"
            ListLog.Columns.Add("Master Type", 180)
            ListLog.Columns.Add("Master Name", 250)
        Else
            Me.Text = "Vouchers Import Log"
            ListLog.Columns.Add("Voucher Type", 150)
            ListLog.Columns.Add("Date", 90)
            ListLog.Columns.Add("Voucher No", 100)
        End If
        ListLog.Columns.Add("Status", 300)

        Dim Cmd As New ADODB.Command
        Cmd.ActiveConnection = MyAtConn
        Cmd.CommandText = "Select C1, C2, C3, CStatus From DollarTBSummary Where FormID = ? And RecType = ? Order By ID"
        Dim Rs As ADODB.Recordset = Cmd.Execute(, New Object() {FormID, P_Type})
        Do Until Rs.EOF
            Dim Row As New ListViewItem(Rs("C1").Value.ToString)
            Row.SubItems.Add(Rs("C2").Value.ToString)
            If P_Type <> 1 Then Row.SubItems.Add(Rs("C3").Value.ToString)
            Row.SubItems.Add(Rs("CStatus").Value.ToString)
            ListLog.Items.Add(Row)
            Rs.MoveNext()
        Loop
        Rs.Close()
    End Sub
End Class
