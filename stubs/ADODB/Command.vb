' Stands in for the COM data objects (ADODB), working over SQLite: a statement with ? placeholders
' run on a connection.
Imports System.Globalization

Public Class Command
    Public Property ActiveConnection As Connection
    Public Property CommandText As String = ""

    ''' <summary>
    ''' Runs CommandText with Parameters (an array, or one value) filling its ? placeholders in
    ''' order. Dates go in as yyyy-MM-dd text (with HH:mm:ss when they have a time), Booleans as 1/0.
    ''' </summary>
    Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing, Optional ByRef Parameters As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
        Dim Values As Object() = Nothing
        If TypeOf Parameters Is Array Then
            Dim Given As Array = DirectCast(Parameters, Array)
            ReDim Values(Given.Length - 1)
            For I As Integer = 0 To Given.Length - 1
                Values(I) = ParamValue(Given.GetValue(I))
            Next
        ElseIf Parameters IsNot Nothing Then
            Values = New Object() {ParamValue(Parameters)}
        End If
        Return ActiveConnection.Run(CommandText, Values, RecordsAffected)
    End Function

    Private Shared Function ParamValue(ByVal Value As Object) As Object
        If Value Is Nothing Then Return DBNull.Value
        If TypeOf Value Is Date Then
            Dim D As Date = DirectCast(Value, Date)
            If D.TimeOfDay = TimeSpan.Zero Then Return D.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            Return D.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End If
        If TypeOf Value Is Boolean Then Return If(DirectCast(Value, Boolean), 1, 0)
        Return Value
    End Function
End Class
