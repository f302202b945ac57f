' Defines the flags and title text that control what TOC slides show, and TitleSlideLayout, which
' picks the layout used for title slides. Both are stored as XML in the presentation tags. Several
' XmlElement names differ from their property names, and stored presentations are matched by those
' element names, so renaming one would stop existing values from loading. TitleSlideLayout
' searches a design's slide master for a title-slide layout by name and records the layout and
' design names rather than the layout object.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.Options.UsedLayouts

Namespace PowerpointToolbox.TOCV3.Options

    ''' <summary>
    ''' Contains attributes describing the content options for toc slides
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    <Common.Attributes.SerializedIn("TocContentOptions", Common.Attributes.Method.XmlInsidePpPres, "Stored in the Presentation Tags")>
    Public Structure TocSlideContentOptions

        ''' <summary>
        ''' Stored under the XML name ContainsSubSectionTitles, not the property name.
        ''' </summary>
        <Description("If set to true, subsection titles will be displayed in the TOC slides (unless the user choose not to display them, via the TOC pane properties).")>
        <XmlElement("ContainsSubSectionTitles")>
        <Browsable(False)>
        Public Property CanContainSubSectionTitles() As Boolean

        <Description("If set to true, slide titles will be displayed in the TOC (unless the user choose not to display them, via the TOC pane properties).")>
        <XmlElement("ContainsSlideTitles")>
        <Browsable(False)>
        Public Property CanContainSlideTitles() As Boolean

        ''' <summary>
        ''' No XmlElement attribute here, so the property name itself is the stored element name.
        ''' </summary>
        <Description("If set to true and ContainsSlideTitles is also set to true, titles from slides not belonging to a (sub)section will be displayed in the TOC")>
        Public Property ContainsParentLessSlidesTitles() As Boolean

        ''' <summary>
        ''' The element name below is spelled exactly as existing presentations store it and must
        ''' stay that way for them to load.
        ''' </summary>
        <Description("If set to true, titles from subsections not belonging to a section will be displayed in the TOC.")>
        <XmlElement("ContainsPrentLessSubsections")>
        Public Property ContainsParentlessSubsections() As Boolean

        <Description("If set to true, appendices' titles will be displayed in the TOC.")>
        Public Property ContainsAppendix() As Boolean

        <Description("If set to true, unnumbered section titles will be displayed in the TOC.")>
        <Browsable(False)>
        Public Property ContainsUnNumberedSections() As Boolean

        <Description("Text to be inserted in the TOC slide title. If empty, LorviLin will leave the TOC slide title untouched.")>
        <Browsable(False)>
        Public Property SlideTitle() As String

    End Structure


    '=========================================================================================================
    <Serializable()>
    <Common.Attributes.SerializedIn("TocContentOptions", Common.Attributes.Method.XmlInsidePpPres, "Stored in the Presentation Tags")>
    Public Class TitleSlideLayout
        Inherits TocLayout

        ''' <summary>
        ''' Chooses the first custom layout named "Title Slide" or "Diapositive de titre", ignoring
        ''' case. If neither name is found, the master's first custom layout is used.
        ''' </summary>
        Public Overrides Sub AssignFirstLayoutWithoutContentPlaceholder(design As Microsoft.Office.Interop.PowerPoint.Design)
            ' PowerPoint collections are 1-based, so index 1 is the first custom layout and serves
            ' as the fallback.
            Dim tempLayout As Microsoft.Office.Interop.PowerPoint.CustomLayout = design.SlideMaster.CustomLayouts(1)
            For Each layout As Microsoft.Office.Interop.PowerPoint.CustomLayout In design.SlideMaster.CustomLayouts
                If String.Equals(layout.Name, "Title Slide", StringComparison.OrdinalIgnoreCase) _
                    OrElse String.Equals(layout.Name, "Diapositive de titre", StringComparison.OrdinalIgnoreCase) Then
                    tempLayout = layout
                    ' The first match wins, so a later layout with the same name is ignored.
                    Exit For
                End If
            Next
            ' Only the names are kept, so the chosen layout is found again later by layout name
            ' and design name.
            LayoutName = tempLayout.Name
            DesignName = design.Name
        End Sub
    End Class

End Namespace
