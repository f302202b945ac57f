Imports LorviLin.Engine.Tools.UI.Validation.Requirements

Namespace PowerPoint.Templates.UI
''' <summary>
''' Builds the checks that must pass before templates and styles are published: a template being
''' edited leaves PowerPoint in its master view, so publishing waits until the normal view is back.
''' </summary>
Public Class TemplatesPublishRequirementsSequenceFactory

    Private ReadOnly _application As MsPowerPoint.Application

    Public Sub New(application As MsPowerPoint.Application)
        _application = application
    End Sub

    Public Function GetPublishRequirements() As RequirementsSequence
        Return New RequirementsSequence(New PowerPointViewRequirement(_application, MsPowerPoint.PpViewType.ppViewNormal))
    End Function
End Class
End Namespace
