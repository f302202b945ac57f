' Toggles whether subsections get their own divider slides. Setting it rebuilds the TOC tree from
' the slides, stores the flag, updates divider visibility, rebuilds the TOC content and refreshes,
' in that order. Availability comes from whether subsections can have slides at all.
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.UserLevel
    Friend Class DisplaySubSectionDividers
        Inherits UserTocOptionViewModelBase

        Public Sub New(updateCommand As ValueUpdateCommands.IValueUpdateCommand(Of Boolean), tocController As PowerpointToolbox.TOCV3.TocController)
            MyBase.New(updateCommand, tocController)
        End Sub

        Public Overrides ReadOnly Property ToolTip As String
            Get
                If IsAvailable Then
                    Return LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplaySubsectionDividers
                Else
                    Return String.Format(LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.OptionDisabledGoToTab, LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.Title)
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property Description As String = LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplayDividers

        Public Overrides ReadOnly Property IsAvailable As Boolean
            Get
                ' Availability and the tooltip both hang on this single flag; when it is False,
                ' the tooltip points to the subsection options tab.
                Return TocOptions.SubSectionsCanHaveSlide
            End Get
        End Property

        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.SubSectionsHaveSlide
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            Dim tocAlgo As PowerpointToolbox.TOCV3.TOCalgorithm = TocController.TocAlgo
            Dim toc As PowerpointToolbox.TOCV3.IPresentationAsTocItem = TocController.Toc
            ' TOC items are read back from the current slides and the tree is rebuilt before the
            ' flag changes, so the steps that follow start from the presentation as it stands now.
            Dim tocItems As List(Of PowerpointToolbox.TOCV3.TocItem) = tocAlgo.CustomTocSlideDAL.GetTocItemsFromSlides(toc)
            toc.BuildTocTree(tocAlgo.CustomTocShapesDAL, tocItems)
            TocOptions.SubSectionsHaveSlide = newValue

            ' Visibility is updated first; BuildTocContent(True) and the refresh then run against
            ' the rebuilt tree and the new flag.
            TocController.UpdateSubSectionDividersVisibility(Value, False)
            TocController.BuildTocContent(True)
            TocController.RefreshToc(False, True, True, False)
        End Sub
    End Class
End Namespace
