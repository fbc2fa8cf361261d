' Stands in for the COM data objects (ADODB), working over SQLite: a recordset's columns, found by
' 0-based position or by name without regard to case.
Imports System.Collections.Generic

Public Class Fields
    Private ReadOnly List As New List(Of Field)

    Friend Sub New(ByVal Owner As Recordset)
        For I As Integer = 0 To Owner.Names.Count - 1
            List.Add(New Field(Owner, I, Owner.Names(I)))
        Next
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    ''' <summary>By name (the first column of that name) or by 0-based position; raises if none.</summary>
    Default Public ReadOnly Property Item(ByVal Index As Object) As Field
        Get
            If TypeOf Index Is String Then
                For Each F As Field In List
                    If String.Equals(F.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return F
                Next
            Else
                Dim I As Integer = CInt(Index)
                If I >= 0 AndAlso I < List.Count Then Return List(I)
            End If
            Throw New ArgumentException("Item cannot be found in the collection corresponding to the requested name or ordinal: " & CStr(Index))
        End Get
    End Property
End Class

Public Class Field
    Private ReadOnly Owner As Recordset
    Private ReadOnly Column As Integer

    Friend Sub New(ByVal Owner As Recordset, ByVal Column As Integer, ByVal Name As String)
        Me.Owner = Owner
        Me.Column = Column
        Me.Name = Name
    End Sub

    Public ReadOnly Property Name As String

    ''' <summary>The value in the current row: DBNull.Value for NULL; raises at BOF or EOF.</summary>
    Public ReadOnly Property Value As Object
        Get
            Return Owner.CurrentValue(Column)
        End Get
    End Property
End Class
