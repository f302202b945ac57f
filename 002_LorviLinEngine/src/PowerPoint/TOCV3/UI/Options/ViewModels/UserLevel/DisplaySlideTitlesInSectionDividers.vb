' Toggles whether section divider slides list their own slide titles. The flag is stored in the
' TOC options and the TOC is refreshed after each change. Availability comes from the section
' slide options, and the tooltip tells three cases apart.
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.UserLevel
    Friend Class DisplaySlideTitlesInSectionDividers
        Inherits UserTocOptionViewModelBase

        Public Sub New(updateCommand As ValueUpdateCommands.IValueUpdateCommand(Of Boolean), tocController As PowerpointToolbox.TOCV3.TocController)
            MyBase.New(updateCommand, tocController)
        End Sub

        Public Overrides ReadOnly Property ToolTip As String
            Get
                ' The checks run in order. If the option is unavailable, the tooltip points to the
                ' section options tab. If it is available but section dividers are off, it says
                ' dividers are disabled. Otherwise it gives the normal description.
                If Not IsAvailable Then
                    Return String.Format(LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.OptionDisabledGoToTab, LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.SectionOptions.Title)
                ElseIf Not TocOptions.SectionsHaveSlide Then
                    Return LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SectionDividersAreDisabled
                Else
                    Return LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SectionDividersContainOwnSlideTitles
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property Description As String = LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplaySlideTitles

        Public Overrides ReadOnly Property IsAvailable As Boolean
            Get
                Return TocOptions.SectionSlideOptions.CanContainOwnSlideTitles
            End Get
        End Property

        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.SectionDividersContainOwnSlideTitles
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            ' The flag is written before the refresh so the regenerated dividers use the new
            ' value.
            TocOptions.SectionDividersContainOwnSlideTitles = newValue
            TocController.RefreshToc(False, True, True, False)
        End Sub
    End Class
End Namespace
