' Toggles whether agenda slides list subsection titles. The flag is stored in the TOC options and
' the TOC is refreshed after each change. The option is offered only when the agenda slide options
' can contain subsection titles.
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.UserLevel
    Friend Class DisplaySubSectionsInAgendaSlide
        Inherits UserTocOptionViewModelBase

        Public Sub New(updateCommand As ValueUpdateCommands.IValueUpdateCommand(Of Boolean), tocController As PowerpointToolbox.TOCV3.TocController)
            MyBase.New(updateCommand, tocController)
        End Sub

        Public Overrides ReadOnly Property ToolTip As String
            Get
                ' Unlike the divider options, there is no second check here: when available the
                ' tooltip is the normal text, and when unavailable it points to the agenda slide
                ' options tab.
                If IsAvailable Then
                    Return LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplaySubsectionTitlesInAgendaSlide
                Else
                    Return String.Format(LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.OptionDisabledGoToTab, LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.Title)
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property Description As String = LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SubsectionTitles

        Public Overrides ReadOnly Property IsAvailable As Boolean
            Get
                Return TocOptions.TocSlidesOptions.CanContainSubSectionTitles
            End Get
        End Property

        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.TOCSlidesContainSubsectionTitles
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            TocOptions.TOCSlidesContainSubsectionTitles = newValue
            ' The refresh runs after the flag is stored and uses the same arguments as the other
            ' display options.
            TocController.RefreshToc(False, True, True, False)
        End Sub
    End Class
End Namespace
