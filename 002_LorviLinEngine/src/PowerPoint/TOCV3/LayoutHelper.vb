Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.SlideConverter.Models
Imports LorviLin.Engine.PowerPoint.SlideConverter.Tools
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI.WPF.Layout

Namespace PowerPoint.TOCV3

    ''' <summary>
    ''' The agenda's layouts: the presentation's content layouts for the pickers, and the layouts
    ''' given to the title slide and the global agenda slides.
    ''' </summary>
    Public NotInheritable Class LayoutHelper

        Private Sub New()
        End Sub

        ''' <summary>The presentation's layouts outside the agenda master, with their previews loading.</summary>
        Public Shared Function GetAllNonTocLayoutViewModels(presentation As Presentation) As List(Of LayoutViewModel)
            Dim layouts = presentation.LayoutsList(excludeTocLayouts:=True)
            Dim previewLoader = New LayoutsPreviewLoader(presentation, layouts)
            previewLoader.Load()
            Return layouts.Select(Function(layout) New LayoutViewModel(New LayoutModel(layout), previewLoader(layout.FullName))).ToList()
        End Function

        ''' <summary>The first slide takes the title slide layout, and the global agenda slides take theirs.</summary>
        Public Shared Sub AssignTitleSlideAndGlobalTocSlideLayouts(toc As IPresentationAsTocItem)
            Dim usedLayouts = toc.tocOptions.UsedSlideLayouts
            usedLayouts.UpdateSlideLayout(toc.Pres.Slides(1), usedLayouts.TitleSliLayout.GetLayoutFromPres(toc.Pres), 1)
            usedLayouts.UpDateGlobalTocSlidesLayouts(toc)
        End Sub
    End Class
End Namespace
