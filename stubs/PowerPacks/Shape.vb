' Stands in for the Visual Basic PowerPacks' Shape: the base of the shapes a ShapeContainer draws.
Imports System.Drawing

Public MustInherit Class Shape
    Public Property Name As String

    Public MustOverride Sub Draw(ByVal G As Graphics)
End Class
