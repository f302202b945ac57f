' Passes only when every shape in the range has a text frame and a non-Nothing text.
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI.Validation.Requirements

Namespace PowerPoint.ShapeManipulation.ShapeSwapper

Public Class ShapesContainTextRequirement
    Inherits Object
    Implements IRequirement

    Private ReadOnly _shapeRange As Microsoft.Office.Interop.PowerPoint.ShapeRange

    Public Sub New(shapeRange As Microsoft.Office.Interop.PowerPoint.ShapeRange)
        _shapeRange = shapeRange
    End Sub

    Public Function IsMet() As Boolean Implements IRequirement.IsMet
        Dim shapes = _shapeRange.ToList
        ' AndAlso means Text() is only called on shapes that report a text frame; an empty range
        ' passes, since All is true for no items.
        Return shapes.All(Function(s) s.TryHasTextFrame AndAlso s.Text() IsNot Nothing)
    End Function

    Public Sub FailedCallback() Implements IRequirement.FailedCallback
    End Sub

End Class

End Namespace
