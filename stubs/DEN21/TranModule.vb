' Stands in for the target program's add-on library (DEN21): voucher record-type ids. The module sits
' in the global namespace, as the program names it (TranModule.GetVchRectypeID) in files that do not
' import DEN21.

Namespace Global

    Public Module TranModule
        ''' <summary>The record-type ids of a voucher: its own and the one it adjusts against.</summary>
        Public Structure udtRectypeID
            Public newRectypeID As Integer
            Public AdjRectypeID As Integer
        End Structure

        Public Enum EnumBSNonAffectiveNature
            Normal = 1
        End Enum

        Public Enum EnumVchMatIssueRecType
            None = 0
        End Enum

        ''' <summary>
        ''' Maps the record-type names the program passes to ids: "Fixed Mode" 1, "NRGP - Non Returnable
        ''' Goods" 2, adjustment "Direct" 1; any other name 0. The voucher type does not change them.
        ''' </summary>
        Public Function GetVchRectypeID(ByVal VchType As Integer, ByVal RectypeName As String, ByVal AdjRectypeName As String) As udtRectypeID
            Dim Ids As udtRectypeID
            Select Case RectypeName
                Case "Fixed Mode" : Ids.newRectypeID = 1
                Case "NRGP - Non Returnable Goods" : Ids.newRectypeID = 2
            End Select
            If AdjRectypeName = "Direct" Then Ids.AdjRectypeID = 1
            Return Ids
        End Function
    End Module

End Namespace
