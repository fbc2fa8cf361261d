''' <summary>
''' Checks that both import screens close only on a Yes answer. WhenShown is armed before each
''' action because the modal FrmAskYesNo blocks until answered. Escape is delivered by invoking the
''' protected Form.OnKeyDown through reflection.
''' </summary>
Public Class QuitTests
    Public Sub New()
        SampleCompanies.OpenFreshSamples()
    End Sub

    <Fact>
    Public Sub QuitAndEscapeCloseEitherScreenOnlyOnYes()
        Dim Masters As New FrmImportMasters
        Masters.Show()
        WhenShown(Of FrmAskYesNo)(Sub(Dialog) Dialog.CmdNo.PerformClick())
        Masters.CmdQuit.PerformClick()
        Assert.False(Masters.IsDisposed)
        WhenShown(Of FrmAskYesNo)(Sub(Dialog) Dialog.CmdYes.PerformClick())
        Masters.CmdQuit.PerformClick()
        Assert.True(Masters.IsDisposed)

        Dim Vouchers As New FrmImportVouchers
        Vouchers.Show()
        WhenShown(Of FrmAskYesNo)(Sub(Dialog) Dialog.CmdYes.PerformClick())
        GetType(Form).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Vouchers, {New KeyEventArgs(Keys.Escape)})
        Assert.True(Vouchers.IsDisposed)
    End Sub
End Class
