' Rebuilds the in-memory agenda tree in two steps: it reads TOC items from the slides, then builds
' the tree on the presentation item from those items.
Imports LorviLin.Common

Namespace PowerPoint.TOCV3.Operations
Public Class RefreshAgendaTree
    Implements IAgendaOperation

    Private ReadOnly _presentationAsTocItem As PowerpointToolbox.TOCV3.IPresentationAsTocItem
    Private ReadOnly _algorithm As PowerpointToolbox.TOCV3.TOCalgorithm
    Public ReadOnly Property Label As String Implements IAgendaOperation.Label
        Get
            Return Language.Messages.PowerPoint.Toc.Refresh.GatherTableOfContentsInformation
        End Get
    End Property

    Public Sub New(presentationAsTocItem As PowerpointToolbox.TOCV3.IPresentationAsTocItem,
                   algorithm As PowerpointToolbox.TOCV3.TOCalgorithm)
        _presentationAsTocItem = presentationAsTocItem
        _algorithm = algorithm
    End Sub

    Public Sub Execute(uiDispatcher As Tools.Async.IThreadDispatcher, Optional statusDisplay As Tools.LorviLinTheme.Windows.WaitWindow.IStatusDisplay = Nothing) Implements IAgendaOperation.Execute
        ' Must run before BuildTocTree, because the tree is built only from the items collected
        ' here.
        Dim tocItems = _algorithm.CustomTocSlideDAL.GetTocItemsFromSlides(_presentationAsTocItem)
        ' The shape DAL is passed alongside the items so that the tree building can use it.
        _presentationAsTocItem.BuildTocTree(_algorithm.CustomTocShapesDAL, tocItems)
    End Sub
End Class
End Namespace
