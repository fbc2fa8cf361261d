' Stands in for the Visual Basic PowerPacks' LineShape: a line from (X1, Y1) to (X2, Y2) in its
' container's coordinates.
Imports System.Drawing

Public Class LineShape
    Inherits Shape

    Public Property X1 As Integer
    Public Property Y1 As Integer
    Public Property X2 As Integer
    Public Property Y2 As Integer

    Public Overrides Sub Draw(ByVal G As Graphics)
        G.DrawLine(Pens.Black, X1, Y1, X2, Y2)
    End Sub
End Class
