' Ends the XML written to open file fileNumber2, printing closing tags innermost first, then
' closing it.
Partial Public Class FrmImportMasters
    Inherits System.Windows.Forms.Form

    Private Function XML_Inv_End(ByVal V_Path As String) As Object
        ' Any failed print or close is skipped silently.
        On Error Resume Next
        Print(fileNumber2, "</REQUESTDATA>")
        Print(fileNumber2, "</IMPORTDATA>")
        Print(fileNumber2, "</BODY>")
        Print(fileNumber2, "</ENVELOPE>")
        FileClose(fileNumber2)
    End Function
    Private Sub GroupBox3_Enter(sender As System.Object, e As System.EventArgs) Handles GroupBox3.Enter

    End Sub


End Class
