' Stands in for the COM data objects (ADODB), working over SQLite: a recordset that reads every row
' of its query into memory when opened, so RecordCount is the real count.
Imports System.Collections.Generic

Public Class Recordset
    Friend Names As List(Of String)
    Friend Rows As List(Of Object())
    Private Position As Integer
    Private TheFields As Fields

    ''' <summary>Accepted and ignored: every recordset is held on the client.</summary>
    Public Property CursorLocation As CursorLocationEnum

    ''' <summary>Runs Source on ActiveConnection. Cursor type, lock type and options are ignored.</summary>
    Public Sub Open(ByVal Source As String, ByVal ActiveConnection As Connection, ByVal CursorType As CursorTypeEnum, ByVal LockType As LockTypeEnum, Optional ByVal Options As Integer = -1)
        If Rows IsNot Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is open.")
        Dim Result As Recordset = ActiveConnection.Run(Source, Nothing, Nothing)
        If Result.Rows IsNot Nothing Then Load(Result.Names, Result.Rows)
    End Sub

    Friend Sub Load(ByVal Names As List(Of String), ByVal Rows As List(Of Object()))
        Me.Names = Names
        Me.Rows = Rows
        Position = 0
        TheFields = New Fields(Me)
    End Sub

    Public Sub Close()
        CheckOpen()
        Names = Nothing
        Rows = Nothing
        TheFields = Nothing
    End Sub

    Public ReadOnly Property State As Integer
        Get
            If Rows Is Nothing Then Return ObjectStateEnum.adStateClosed
            Return ObjectStateEnum.adStateOpen
        End Get
    End Property

    Public ReadOnly Property Fields As Fields
        Get
            CheckOpen()
            Return TheFields
        End Get
    End Property

    ''' <summary>rs("Name") is rs.Fields("Name").</summary>
    Default Public ReadOnly Property Item(ByVal Index As Object) As Field
        Get
            Return Fields(Index)
        End Get
    End Property

    Public ReadOnly Property RecordCount As Integer
        Get
            CheckOpen()
            Return Rows.Count
        End Get
    End Property

    Public ReadOnly Property EOF As Boolean
        Get
            CheckOpen()
            Return Position >= Rows.Count
        End Get
    End Property

    ''' <summary>There is no moving back, so this is true only when there are no rows.</summary>
    Public ReadOnly Property BOF As Boolean
        Get
            CheckOpen()
            Return Rows.Count = 0
        End Get
    End Property

    Public Sub MoveNext()
        If EOF Then Throw New InvalidOperationException(NoCurrentRecord)
        Position += 1
    End Sub

    Public Sub MoveFirst()
        If BOF Then Throw New InvalidOperationException(NoCurrentRecord)
        Position = 0
    End Sub

    ''' <summary>A second recordset over the same rows, at the first row.</summary>
    Public Function Clone(Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified) As Recordset
        CheckOpen()
        Dim Copy As New Recordset
        Copy.Load(Names, Rows)
        Return Copy
    End Function

    ''' <summary>The value in column Column of the current row; raises at BOF or EOF.</summary>
    Friend Function CurrentValue(ByVal Column As Integer) As Object
        If EOF Then Throw New InvalidOperationException(NoCurrentRecord)
        Return Rows(Position)(Column)
    End Function

    Private Const NoCurrentRecord As String = "Either BOF or EOF is True, or the current record has been deleted."

    Private Sub CheckOpen()
        If Rows Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
    End Sub
End Class
