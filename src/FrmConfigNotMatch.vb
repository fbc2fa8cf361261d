''' <summary>
''' Lists the target company settings that differ from the ones the tool needs, as
''' MasterConfig.CheckConfig found them: the caller sets P_UDTCount and Udt_Mismatch before
''' ShowDialog.
''' </summary>
Public Class FrmConfigNotMatch
    Public P_UDTCount As Integer
    Public Udt_Mismatch() As DEN21.MasterConfig.udtMismatchConfig

    Private Sub FrmConfigNotMatch_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible Then Exit Sub
        LblMsg.Text = P_UDTCount & " settings of the target company differ from the ones required. Change them in the target company and start again."
        ListConfig.Items.Clear()
        For I As Integer = 0 To P_UDTCount - 1
            Dim Row As New ListViewItem(Udt_Mismatch(I).SettingName)
            Row.SubItems.Add(Udt_Mismatch(I).ExpectedValue)
            Row.SubItems.Add(Udt_Mismatch(I).TargetValue)
            ListConfig.Items.Add(Row)
        Next
    End Sub
End Class
