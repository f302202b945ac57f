' Toggles whether subsection divider slides list their own slide titles. The flag is stored in the
' TOC options and the TOC is refreshed after each change.
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.UserLevel
    Friend Class DisplaySlideTitlesInSubSectionDividers
        Inherits UserTocOptionViewModelBase

        Public Sub New(updateCommand As ValueUpdateCommands.IValueUpdateCommand(Of Boolean), tocController As PowerpointToolbox.TOCV3.TocController)
            MyBase.New(updateCommand, tocController)
        End Sub

        Public Overrides ReadOnly Property Description As String = LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplaySlideTitles

        Public Overrides ReadOnly Property IsAvailable As Boolean
            Get
                ' Both conditions must hold: subsections must be able to have divider slides at
                ' all, and their slide options must allow their own slide titles. If either is
                ' False, the option is disabled.
                Return TocOptions.SubSectionsCanHaveSlide AndAlso TocOptions.SubSectionSlideOptions.CanContainOwnSlideTitles
            End Get
        End Property

        Public Overrides ReadOnly Property ToolTip As String
            Get
                ' If the option is unavailable, the tooltip sends the user to the subsection
                ' options tab. If it is available but subsection dividers are switched off, it
                ' reports them disabled. Only otherwise is the normal tooltip shown.
                If Not IsAvailable Then
                    Return String.Format(LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.OptionDisabledGoToTab, LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.Title)
                ElseIf Not TocOptions.SubSectionsHaveSlide Then
                    Return LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SubsectionDividersAreDisabled
                Else
                    Return LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SubSectionDividersContainOwnSlideTitles
                End If
            End Get
        End Property

        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.SubSectionDividersContainOwnSlideTitles
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            ' The flag is set first and the refresh runs after, so the rebuilt dividers reflect
            ' the new value.
            TocOptions.SubSectionDividersContainOwnSlideTitles = newValue
            TocController.RefreshToc(False, True, True, False)
        End Sub
    End Class
End Namespace
