' Toggles whether section divider slides list the titles of their subsections. The flag lives in
' the TOC options, and a refresh follows each change. Availability depends on whether the section
' slide options allow their own subsections.
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.UserLevel
    Friend Class DisplaySubSectionTitlesInSectionDividers
        Inherits UserTocOptionViewModelBase

        Public Sub New(updateCommand As ValueUpdateCommands.IValueUpdateCommand(Of Boolean), tocController As PowerpointToolbox.TOCV3.TocController)
            MyBase.New(updateCommand, tocController)
        End Sub

        Public Overrides ReadOnly Property ToolTip As String
            Get
                ' If the option is unavailable, the tooltip points to the section options tab. If
                ' it is available but section dividers are off, it reports them disabled.
                ' Otherwise it shows the normal tooltip.
                If Not IsAvailable Then
                    Return String.Format(LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.OptionDisabledGoToTab, LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.SectionOptions.Title)
                ElseIf Not TocOptions.SectionsHaveSlide Then
                    Return LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SectionDividersAreDisabled
                Else
                    Return LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplaySubsectionTitlesInSectionDivider
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property Description As String = LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SubsectionTitles

        Public Overrides ReadOnly Property IsAvailable As Boolean
            Get
                ' Only CanContainOwnSubSections decides availability. SectionsHaveSlide affects
                ' just the tooltip, so the option stays enabled while section dividers are off.
                Return TocOptions.SectionSlideOptions.CanContainOwnSubSections
            End Get
        End Property

        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.SectionDividersContainOwnSubSections
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            ' The value is written through the controller's current Toc object and its tocOptions,
            ' and the refresh then regenerates the dividers with it.
            Dim tocContentOptions As PowerpointToolbox.TOCV3.IPresentationAsTocItem = TocController.Toc
            tocContentOptions.tocOptions.SectionDividersContainOwnSubSections = newValue
            TocController.RefreshToc(False, True, True, False)
        End Sub
    End Class
End Namespace
