' Checks the current application selection and passes only when the selection can be read and none
' of its shapes is a footnote shape.
Imports LorviLin.Engine.PowerPoint.Footnotes
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI.Validation.Requirements

Namespace PowerPoint.ShapeManipulation.ShapeSwapper

Public Class SelectedShapeIsNotFootNoteShapeRequirement
    Inherits Object
    Implements IRequirement

    Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application

    Public Sub New(application As Microsoft.Office.Interop.PowerPoint.Application)
        _application = application
    End Sub

    Public Function IsMet() As Boolean Implements IRequirement.IsMet
        Dim pptSelection = _application.TryGetSelection()
        ' When no selection can be obtained, the requirement fails rather than passes.
        If pptSelection Is Nothing Then Return False

        ' Passes when no shape matches, including when the selection has no shapes.
        Return pptSelection.SaferShapes().FirstOrDefault(Function(shape) IsFootnoteShape(shape)) Is Nothing
    End Function

    Public Sub FailedCallback() Implements IRequirement.FailedCallback
    End Sub

End Class

End Namespace
