' Lists the other open PowerPoint presentations that can serve as agenda design sources, for the
' template options tab. Each presentation must have a window and an agenda set up, and must not be
' the active presentation. Each match becomes a view model identified by its full path.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.TOCV3.UI
    Public Class OpenPresentationsRetriever

        Private ReadOnly _activePresentation As Microsoft.Office.Interop.PowerPoint.Presentation
        Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application

        Public Sub New(activePresentation As Microsoft.Office.Interop.PowerPoint.Presentation, application As Microsoft.Office.Interop.PowerPoint.Application)
            _activePresentation = activePresentation
            _application = application
        End Sub

        Public Function GetOpenPresentations() As List(Of AgendaDesignSourceViewModel)
            Return _application _
                .Presentations _
                .AsEnumerable() _
                .Where(AddressOf WithValidAgendaSource) _
                .Select(AddressOf GetOpenPresentationAgendaDesignViewModel) _
                .ToList()
        End Function

        Private Function WithValidAgendaSource(pres As Microsoft.Office.Interop.PowerPoint.Presentation) As Boolean
            ' FullName is the path-based identity. When there is no active presentation, the right
            ' side is Nothing, which VB string comparison treats as an empty string, so no named
            ' presentation is excluded on that ground.
            Return Not pres.IsWindowless() AndAlso pres.IsAgendaSetUp() AndAlso pres.FullName <> _activePresentation?.FullName
        End Function

        Private Shared Function GetOpenPresentationAgendaDesignViewModel(presentation As Microsoft.Office.Interop.PowerPoint.Presentation) As AgendaDesignSourceViewModel
            Return New AgendaDesignSourceViewModel(presentation.FullName)
        End Function

    End Class
End Namespace
