' Validation requirement that runs the template check on the presentation given at construction.
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.LibraryV2.Publish
Imports LorviLin.Engine.Tools.UI.Validation.Requirements

Namespace PowerPoint.Templates
    Public Class PresentationIsFromLorviLinTemplateRequirement
        Implements IRequirement

        Private ReadOnly _presentation As MsPowerPoint.Presentation
        Public Sub New(presentation As MsPowerPoint.Presentation)
            _presentation = presentation
        End Sub

        ''' <summary>
        ''' Never returns False: either the check passes and True is returned, or its exception
        ''' propagates to the caller.
        ''' </summary>
        Public Function IsMet() As Boolean Implements IRequirement.IsMet
            Dim templateChecker = New TemplateChecker()
            templateChecker.ThrowIfPresentationNotLorviLinTemplate(_presentation)
            Return True
        End Function

        Public Sub FailedCallback() Implements IRequirement.FailedCallback
            'No op
        End Sub
    End Class

End Namespace
