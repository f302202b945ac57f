' For each kind of TOC slide, finds the layout that slides of that kind use and the layout where
' that kind's TOC template is stored. Both come from the presentation held by the given
' IPresentationAsTocItem. For Toc, SectionDivider and SubSectionDivider, Retrieve reads the layout
' names saved in the TOC options and resolves them on the slide master of the named design. It
' then pairs each result with the storage layout found among the presentation's TOC layouts.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.Options
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.TOCV3.TocLayoutsPreparationForEdition
    Public Class LayoutTypeToContentAndTocLayoutsRetriever

        Private ReadOnly _presentationAsTocItem As IPresentationAsTocItem

        Public Sub New(ByVal presentationAsTocItem As IPresentationAsTocItem)
            _presentationAsTocItem = presentationAsTocItem
        End Sub

        ''' <summary>
        ''' The three keys are distinct enum values, so ToDictionary never meets a duplicate key.
        ''' The tuple element names Content and Toc come from the declared return type.
        ''' </summary>
        Public Function Retrieve() As Dictionary(Of TocTemplateShape.TemplateUseType, (Content As CustomLayout, Toc As CustomLayout))
            Dim presentation As Presentation = _presentationAsTocItem.Pres

            ' Fetched once and reused for all three storage-layout lookups.
            Dim customLayouts As CustomLayouts = presentation.GetTocLayouts()
            Return {TocTemplateShape.TemplateUseType.Toc, TocTemplateShape.TemplateUseType.SectionDivider, TocTemplateShape.TemplateUseType.SubSectionDivider}.
                ToDictionary(Function(type) type, Function(type) (GetContentLayout(GetTocLayoutFromType(type), presentation), GetTocCustomLayout(type, customLayouts)))
        End Function

        Private Shared Function GetTocCustomLayout(ByVal tocLayoutType As TocTemplateShape.TemplateUseType, ByVal customLayouts As CustomLayouts) As CustomLayout
            Return TocLayoutHelper.GetStorageLayout(tocLayoutType, customLayouts)
        End Function

        Private Shared Function GetContentLayout(ByVal tocLayout As UsedLayouts.TocLayout, ByVal presentation As Presentation) As CustomLayout
            ' Looks up the layout by name only on the slide master of the design named in the
            ' options, so a layout with the same name under another design is not picked.
            Dim master As Master = presentation.TryGetDesignByName(tocLayout.DesignName).SlideMaster
            Return presentation.GetLayoutByName(tocLayout.LayoutName, master)
        End Function

        Private Function GetTocLayoutFromType(ByVal templateUseType As TocTemplateShape.TemplateUseType) As UsedLayouts.TocLayout
            Dim usedSlideLayouts As UsedLayouts = _presentationAsTocItem.tocOptions.UsedSlideLayouts
            Select Case templateUseType
                Case TocTemplateShape.TemplateUseType.Toc
                    Return usedSlideLayouts.TocSlidesLayout
                Case TocTemplateShape.TemplateUseType.SectionDivider
                    Return usedSlideLayouts.SectionLayout
                Case TocTemplateShape.TemplateUseType.SubSectionDivider
                    Return usedSlideLayouts.SubsectionLayout
                ' Retrieve passes only the three values handled above, so this branch is not
                ' reached from it.
                Case Else
                    Throw New ComponentModel.InvalidEnumArgumentException(NameOf(templateUseType), templateUseType, GetType(TocTemplateShape.TemplateUseType))
            End Select
        End Function

    End Class
End Namespace
