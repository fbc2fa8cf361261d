' Stands in for the target program's add-on library (DEN21): the target company's connection,
' opened by MasterConfig.ActivateAddOn and used by every other class, and the statements run on it.
' Every value goes into the SQL as a ? parameter.

Friend Module Target
    ''' <summary>The target company, open between ActivateAddOn and DeActivateAddOn.</summary>
    Friend Conn As ADODB.Connection

    ''' <summary>Runs a statement that changes rows.</summary>
    Friend Sub Exec(ByVal Sql As String, ByVal ParamArray Values() As Object)
        Run(Sql, Values)
    End Sub

    ''' <summary>Runs a query and gives all its rows.</summary>
    Friend Function Query(ByVal Sql As String, ByVal ParamArray Values() As Object) As ADODB.Recordset
        Return Run(Sql, Values)
    End Function

    ''' <summary>The first column of the first row of a query, or Nothing when there is no row or it is null.</summary>
    Friend Function Scalar(ByVal Sql As String, ByVal ParamArray Values() As Object) As Object
        Dim Rs As ADODB.Recordset = Run(Sql, Values)
        If Rs.EOF Then Return Nothing
        If IsDBNull(Rs.Fields(0).Value) Then Return Nothing
        Return Rs.Fields(0).Value
    End Function

    Private Function Run(ByVal Sql As String, ByVal Values() As Object) As ADODB.Recordset
        If Conn Is Nothing Then Throw New InvalidOperationException("The add-on is not activated.")
        Dim Cmd As New ADODB.Command
        Dim Affected As Object = Nothing
        Dim Params As Object = Values
        Cmd.ActiveConnection = Conn
        Cmd.CommandText = Sql
        Return Cmd.Execute(Affected, Params, -1)
    End Function

    ''' <summary>A value read from a row, with null as Nothing's default for the wanted type.</summary>
    Friend Function Value(ByVal Rs As ADODB.Recordset, ByVal Column As String) As Object
        Dim V As Object = Rs.Fields(Column).Value
        If IsDBNull(V) Then Return Nothing
        Return V
    End Function
End Module
