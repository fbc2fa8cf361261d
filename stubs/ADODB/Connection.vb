' Stands in for the COM data objects (ADODB), working over SQLite: a connection to the SQLite file
' named by the Data Source of an OLE DB style connection string.
Imports System.Collections.Generic
Imports Mono.Data.Sqlite

Public Class Connection
    Private Db As SqliteConnection

    ''' <summary>Provider=...;Data Source=file. Keys other than Data Source are ignored.</summary>
    Public Property ConnectionString As String = ""

    Public ReadOnly Property State As Integer
        Get
            If Db Is Nothing Then Return ObjectStateEnum.adStateClosed
            Return ObjectStateEnum.adStateOpen
        End Get
    End Property

    ''' <summary>
    ''' Opens the file named by Data Source, in ConnectionString when given, else in the
    ''' ConnectionString property. Like SQLite itself, a missing file is created empty.
    ''' </summary>
    Public Sub Open(Optional ByVal ConnectionString As String = "")
        If Db IsNot Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is open.")
        If ConnectionString <> "" Then Me.ConnectionString = ConnectionString
        Dim File As String = DataSource(Me.ConnectionString)
        If File = "" Then Throw New ArgumentException("The connection string names no Data Source.")
        Dim Cn As New SqliteConnection("Data Source=" & File & ";Version=3")
        Cn.Open()
        Db = Cn
    End Sub

    Public Sub Close()
        CheckOpen()
        Db.Close()
        Db = Nothing
    End Sub

    ''' <summary>
    ''' Runs one statement. A query gives an open Recordset holding all its rows; any other
    ''' statement gives a closed one, and RecordsAffected gets the count of changed rows.
    ''' </summary>
    Public Function Execute(ByVal CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
        Return Run(CommandText, Nothing, RecordsAffected)
    End Function

    ''' <summary>
    ''' Rewrites the Jet SQL for SQLite and runs it, filling its ? placeholders from Parameters in
    ''' order. Whether it is a query is told by whether it returns columns.
    ''' </summary>
    Friend Function Run(ByVal Sql As String, ByVal Parameters As Object(), ByRef RecordsAffected As Object) As Recordset
        CheckOpen()
        Dim Result As New Recordset
        Using Cmd As SqliteCommand = Db.CreateCommand()
            Cmd.CommandText = JetSql.ToSqlite(Sql)
            If Parameters IsNot Nothing Then
                For Each P As Object In Parameters
                    Dim Param As New SqliteParameter()
                    Param.Value = P
                    Cmd.Parameters.Add(Param)
                Next
            End If
            Using Reader As SqliteDataReader = Cmd.ExecuteReader()
                If Reader.FieldCount > 0 Then
                    Dim Names As New List(Of String)
                    For I As Integer = 0 To Reader.FieldCount - 1
                        Names.Add(Reader.GetName(I))
                    Next
                    Dim Rows As New List(Of Object())
                    Do While Reader.Read()
                        Dim Row(Reader.FieldCount - 1) As Object
                        Reader.GetValues(Row)
                        Rows.Add(Row)
                    Loop
                    Result.Load(Names, Rows)
                End If
                Reader.Close()
                RecordsAffected = Reader.RecordsAffected
            End Using
        End Using
        Return Result
    End Function

    Private Sub CheckOpen()
        If Db Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
    End Sub

    Private Shared Function DataSource(ByVal ConnStr As String) As String
        For Each Part As String In ConnStr.Split(";"c)
            Dim Eq As Integer = Part.IndexOf("="c)
            If Eq > 0 AndAlso String.Equals(Part.Substring(0, Eq).Trim(), "Data Source", StringComparison.OrdinalIgnoreCase) Then
                Return Part.Substring(Eq + 1).Trim().Trim(""""c, "'"c)
            End If
        Next
        Return ""
    End Function
End Class
