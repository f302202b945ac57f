Imports LorviLin.Common
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.UserLevel
Friend Class DoNotCountHiddenSlidesInPagination
    Inherits UserTocOptionViewModelBase

    Public Sub New(updateCommand As IValueUpdateCommand(Of Boolean), tocController As PowerpointToolbox.TOCV3.TocController, paginationVisible As Boolean)
        MyBase.New(updateCommand, tocController)
        ' Availability is fixed at construction from the pagination check; nothing here updates it
        ' later.
        _IsAvailable = paginationVisible
    End Sub

    Public Overrides ReadOnly Property Description As String = Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SkipSlideNumbersOnHiddenSlides

    Public Overrides ReadOnly Property IsAvailable As Boolean


    Protected Overrides Function InnerGetValue() As Boolean
        ' Reads False whenever the option is unavailable, even if the stored option is True.
        Return TocOptions.UserPresentationOptions.DoNotCountHiddenSlidesInPagination AndAlso IsAvailable
    End Function

    Protected Overrides Sub InnerSetValue(newValue As Boolean)
        TocOptions.UserPresentationOptions.DoNotCountHiddenSlidesInPagination = newValue

        'fix that sometime, sections are not visible depending on options selected
        '(if section option is updated and is only visible option, it did not refresh the agenda tree)
        If newValue = False AndAlso TocOptions.SectionsHaveSlide = False Then
            TocController.Toc.MarkForHardRefresh()
        End If

        ' Runs after the optional hard-refresh mark, so a marked refresh uses it.
        TocController.RefreshToc(False, True, True, False)
    End Sub
End Class
End Namespace
