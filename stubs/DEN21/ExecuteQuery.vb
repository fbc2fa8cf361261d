' Stands in for the target program's add-on library (DEN21): running the program's own queries on
' the target company.

Public Class ExecuteQuery

    ''' <summary>Runs the query Sql on the target company and gives its rows. Mode is not needed.</summary>
    Public Function RunSqlQueryReturn(ByVal Sql As String, Optional ByVal Mode As Integer = 1) As ADODB.Recordset
        Return Query(Sql)
    End Function

    ''' <summary>The same, for the Nepali date table (Nepalidate), which the target company holds too.</summary>
    Public Function RunNepaliSqlQueryReturn(ByVal Sql As String, Optional ByVal Mode As Integer = 1) As ADODB.Recordset
        Return Query(Sql)
    End Function

End Class
