' Base for option view models that depend on the presentation's TOC algorithm; subclasses supply
' the presentation and read IsStandardAlgo.
Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels
    Public MustInherit Class AlgoDependentAgendaOptionViewModelBase

        Private ReadOnly _presentation As Microsoft.Office.Interop.PowerPoint.Presentation

        Protected Sub New(presentation As Microsoft.Office.Interop.PowerPoint.Presentation)
            _presentation = presentation
        End Sub

        Public ReadOnly Property IsStandardAlgo As Boolean
            Get
                ' The algorithm is queried on every read, so a change of algorithm shows without
                ' recreating the view model.
                Return PowerpointToolbox.TOCV3.TOCalgorithm.GetAlgoUID(_presentation) = "Standard"
            End Get
        End Property

    End Class
End Namespace
