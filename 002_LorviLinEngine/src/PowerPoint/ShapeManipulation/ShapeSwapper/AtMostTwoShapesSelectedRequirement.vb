' Passes only when the given shape range holds two shapes or fewer; its failure callback does
' nothing.
Imports LorviLin.Engine.Tools.UI.Validation.Requirements

Namespace PowerPoint.ShapeManipulation.ShapeSwapper

Public Class AtMostTwoShapesSelectedRequirement
    Inherits Object
    Implements IRequirement

    Private ReadOnly _shapeRange As Microsoft.Office.Interop.PowerPoint.ShapeRange

    Public Sub New(shapeRange As Microsoft.Office.Interop.PowerPoint.ShapeRange)
        _shapeRange = shapeRange
    End Sub

    Public Function IsMet() As Boolean Implements IRequirement.IsMet
        ' An empty range (count 0) also passes.
        Return _shapeRange.Count <= 2
    End Function

    Public Sub FailedCallback() Implements IRequirement.FailedCallback
    End Sub

End Class

End Namespace
