' Holds the agenda-slide options for the standard algorithm, which consist of one layout-copier
' view model supplied by the caller.
Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels.AlgoSpecificOptions
    Public Class StandardSpecificAgendaSlideOptions
        Public Property LayoutCopierViewModel As LayoutCopierViewModel

        Public Sub New (layoutCopierViewModel As LayoutCopierViewModel)
            Me.LayoutCopierViewModel = layoutCopierViewModel
        End Sub
    End Class

End Namespace
