''' <summary>
''' Asks a yes/no question. The caller sets Caption and MSG, shows it with ShowDialog and reads
''' YesNoID afterwards: 1 for Yes; 2 for No, Escape or the close box.
''' </summary>
Public Class FrmAskYesNo
    Public Property Caption As String
        Get
            Return Me.Text
        End Get
        Set(ByVal Value As String)
            Me.Text = Value
        End Set
    End Property

    Public Property MSG As String
        Get
            Return LblMsg.Text
        End Get
        Set(ByVal Value As String)
            LblMsg.Text = Value
        End Set
    End Property

    Private Sub FrmAskYesNo_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If Me.DialogResult = DialogResult.Yes Then YesNoID = 1 Else YesNoID = 2
    End Sub
End Class
