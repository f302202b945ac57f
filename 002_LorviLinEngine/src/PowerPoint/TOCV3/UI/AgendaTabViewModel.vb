Imports LorviLin.Common
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.LorviLinTheme.Tabs

Namespace PowerPoint.TOCV3.UI
    ''' <summary>
    ''' The agenda tab of the presentation options: it holds the agenda's own tabs (display options
    ''' first, then the admin tabs) for the presentation it was built on.
    ''' </summary>
    Public Class AgendaTabViewModel
        Implements IPresentationOptionsTabViewModel

        Public ReadOnly Property Presentation As Microsoft.Office.Interop.PowerPoint.Presentation
        Public ReadOnly Property TocController As TocController
        Public ReadOnly Property SecondLevelTabsViewModels As List(Of ILoadableTabViewModel)

        Public Sub New(presentation As Microsoft.Office.Interop.PowerPoint.Presentation, tocController As TocController, secondLevelTabsViewModels As IEnumerable(Of ILoadableTabViewModel))
            Me.Presentation = presentation
            Me.TocController = tocController
            Me.SecondLevelTabsViewModels = secondLevelTabsViewModels.ToList()
        End Sub

        Public ReadOnly Property Header As String Implements IPresentationOptionsTabViewModel.Header
            Get
                Return Language.Messages.PowerPoint.Toc.EditAgenda.Agenda
            End Get
        End Property

        Public ReadOnly Property IconKey As String Implements IPresentationOptionsTabViewModel.IconKey
            Get
                Return "AgendaIconViewbox"
            End Get
        End Property
    End Class
End Namespace
