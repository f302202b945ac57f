' Boolean user option backed by TocOptions.TOCSlidesContainSlideTitles, available only when the
' agenda slide options allow slide titles.
Imports LorviLin.Common
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.UserLevel
Friend Class DisplaySlideTitlesInAgendaSlide
    Inherits UserTocOptionViewModelBase

    Public Sub New(updateCommand As IValueUpdateCommand(Of Boolean), tocController As PowerpointToolbox.TOCV3.TocController)
        MyBase.New(updateCommand, tocController)
    End Sub

    Public Overrides ReadOnly Property ToolTip As String
        Get
            ' When unavailable, the tooltip is built from the OptionDisabledGoToTab format with
            ' the agenda slide options tab title filled in.
            If IsAvailable Then
                Return Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplaySlideTitlesInAgendaSlide
            End If
            Return String.Format(Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.OptionDisabledGoToTab, Language.Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.Title)
        End Get
    End Property

    Public Overrides ReadOnly Property Description As String = Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplaySlideTitles

    Public Overrides ReadOnly Property IsAvailable As Boolean
        Get
            Return TocOptions.TocSlidesOptions.CanContainSlideTitles
        End Get
    End Property

    Protected Overrides Function InnerGetValue() As Boolean
        Return TocOptions.TOCSlidesContainSlideTitles
    End Function

    Protected Overrides Sub InnerSetValue(newValue As Boolean)
        ' The option is stored before RefreshToc runs, so the refresh reads the new value.
        TocOptions.TOCSlidesContainSlideTitles = newValue
        TocController.RefreshToc(False, True, True, False)
    End Sub
End Class
End Namespace
