' Turns a field value into text, and gives an empty string for null values.
Partial Public Class FrmImportVouchers
    Inherits System.Windows.Forms.Form

#Region "Function to Get field value"
    Private Function GetFieldval(ByVal P_Val As Object) As Object
        ' A failed conversion leaves LStr empty.
        On Error Resume Next
        Dim LStr As String = ""
        LStr = P_Val
        If IsDBNull(LStr) = True Then LStr = ""
        If LStr = Nothing Then LStr = ""
        GetFieldval = LStr
    End Function
#End Region

End Class
