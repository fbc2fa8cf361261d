' Stands in for the Visual Basic PowerPacks' ShapeContainer: the control that hosts shapes and
' draws them.
Imports System.Windows.Forms

Public Class ShapeContainer
    Inherits Control

    Public ReadOnly Property Shapes As New List(Of Shape)

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        For Each S As Shape In Shapes
            S.Draw(e.Graphics)
        Next
    End Sub
End Class
