' Builds section and subsection divider slides in which one pasted "SECTIONTITLE" template shape
' carries the item's number and name. Each refresh method takes the items of its type from
' PresentationAsTocItem, sets the slide title, deletes earlier TOC shapes on that slide, pastes
' the template shape there and writes the composed text into it. Sections cache their text in
' ContentString, so unchanged ones are skipped unless forceUpdate is set, while subsections are
' rebuilt on every call. Both refresh methods read the "SECTIONTITLE" entry from the dictionary
' they receive.
Imports LorviLin.Engine.Core
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Namespace PowerpointToolbox.TOCV3.CustomAlgo
    Public Class SingleShapeShapeDAL : Inherits ShapeDAL

        Public Sub New(ByVal presentationAsTocItem As IPresentationAsTocItem)
            MyBase.New(presentationAsTocItem)
        End Sub

        Public Overrides ReadOnly Property NecessarySecDividerShapes As Dictionary(Of String, TocTemplateShape.TemplateShapeType)
            Get
                ' The map is built on first read and kept in the backing field, so later reads
                ' return the same instance.
                If _NecessarySecDividerShapes Is Nothing Then
                    _NecessarySecDividerShapes = New Dictionary(Of String, TocTemplateShape.TemplateShapeType) From {
                            {"SECTIONTITLE", TocTemplateShape.TemplateShapeType.Any}
                    }
                End If
                Return _NecessarySecDividerShapes
            End Get
        End Property

        Public Overrides ReadOnly Property NecessarySubSecDividerShapes As Dictionary(Of String, TocTemplateShape.TemplateShapeType)
            Get
                If _NecessarySubSecDividerShapes Is Nothing Then
                    _NecessarySubSecDividerShapes = New Dictionary(Of String, TocTemplateShape.TemplateShapeType) From {
                            {"SECTIONTITLE", TocTemplateShape.TemplateShapeType.Any}
                    }
                End If
                Return _NecessarySubSecDividerShapes
            End Get
        End Property

        Public Overrides Sub RefreshSectionDividers(ByVal sectionShapes As Dictionary(Of String, TocTemplateShape), ByVal statusDisplay As IStatusDisplay, Optional ByVal forceUpdate As Boolean = False, Optional ByVal displayWarningMessages As Boolean = True)

            Dim slides As Microsoft.Office.Interop.PowerPoint.Slides = Presentation.Slides
            Dim sections As List(Of TocItem) = PresentationAsTocItem.GetElementsOfType(TocItem.TocItemType.Section)
            ' With no sections the method returns before touching any slide.
            If sections.Count = 0 Then
                Return
            End If

            ' The loop variable is typed Section, so each TocItem is cast and any other item type
            ' would throw InvalidCastException.
            For Each currentSection As Section In sections

                'We set the title of the slide
                ReminderShapesDAL.SetSlideTitle(slides.Item(currentSection.currentSlideIndex), PresentationAsTocItem.tocOptions.SectionSlideOptions.SlideTitle)

                Dim textForSectionIcon As String
                ' Example: BeforeSecNum "Part ", ZeroBeforeSecNum on, SectionNumber 3 with string
                ' "3", AfterSecNum ".", name "Intro" gives "Part 03. Intro", while section 12 gets
                ' no leading zero.
                If currentSection.IsNumbered Then
                    textForSectionIcon = PresentationAsTocItem.tocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.BeforeSecNum _
                                         & If(PresentationAsTocItem.tocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.ZeroBeforeSecNum _
                                                    AndAlso currentSection.SectionNumber < 10, "0", "") _
                                         & currentSection.SectionNumberString _
                                         & PresentationAsTocItem.tocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.AfterSecNum _
                                         & " " _
                                         & currentSection.Name
                Else
                    textForSectionIcon = currentSection.Name
                End If

                ' The slide title was already set above, so it is refreshed even when the shape
                ' text is unchanged and the rest is skipped.
                If textForSectionIcon = currentSection.ContentString AndAlso Not forceUpdate Then
                    Continue For
                End If
                ' Old TOC shapes are removed before pasting, otherwise each refresh would stack
                ' another title shape on the slide.
                DeleteExistingTocShapes(slides.Item(currentSection.currentSlideIndex))
                currentSection.ContentString = textForSectionIcon

                SetStatusDisplayDetailsToSection(statusDisplay, currentSection)

                Dim currentSlide As Microsoft.Office.Interop.PowerPoint.Slide = slides.Item(currentSection.currentSlideIndex)

                Dim subSecNumberNameShape As Microsoft.Office.Interop.PowerPoint.Shape
                ' Dictionary.Item throws KeyNotFoundException if the passed shapes lack a
                ' "SECTIONTITLE" entry.
                subSecNumberNameShape = sectionShapes.Item("SECTIONTITLE").PasteShape(currentSlide, True)
                Dim subSecTextFrame As Microsoft.Office.Interop.PowerPoint.TextFrame
                subSecTextFrame = subSecNumberNameShape.TextFrame
                Dim subSecTextRange As Microsoft.Office.Interop.PowerPoint.TextRange
                subSecTextRange = subSecTextFrame.TextRange

                ' Assigning the whole text replaces any text the template shape held.
                subSecTextRange.Text = textForSectionIcon
            Next
        End Sub

        Public Overrides Sub RefreshSubSectionDividers(ByVal subSectionShapes As Dictionary(Of String, TocTemplateShape), ByVal statusDisplay As IStatusDisplay, Optional ByVal forceUpdate As Boolean = False, Optional ByVal displayWarningMessages As Boolean = True)

            Dim slides As Microsoft.Office.Interop.PowerPoint.Slides = Presentation.Slides
            Dim subSections As List(Of TocItem) = PresentationAsTocItem.GetElementsOfType(TocItem.TocItemType.SubSection)
            ' With no subsections the method returns before touching any slide.
            If subSections.Count = 0 Then
                Return
            End If

            For Each currentSubSection As SubSection In subSections

                'We set the title of the slide
                ReminderShapesDAL.SetSlideTitle(slides.Item(currentSubSection.currentSlideIndex), PresentationAsTocItem.tocOptions.SubSectionSlideOptions.SlideTitle)

                ' There is no ContentString comparison here, so every subsection slide is cleared
                ' and rebuilt on each call whatever forceUpdate is.
                DeleteExistingTocShapes(slides.Item(currentSubSection.currentSlideIndex))

                SetStatusDisplayDetailsToSection(statusDisplay, currentSubSection)

                Dim currentSlide As Microsoft.Office.Interop.PowerPoint.Slide = slides.Item(currentSubSection.currentSlideIndex)

                Dim subSecNumberNameShape As Microsoft.Office.Interop.PowerPoint.Shape
                subSecNumberNameShape = subSectionShapes.Item("SECTIONTITLE").PasteShape(currentSlide, True)
                Dim subSecTextFrame As Microsoft.Office.Interop.PowerPoint.TextFrame
                subSecTextFrame = subSecNumberNameShape.TextFrame
                Dim subSecTextRange As Microsoft.Office.Interop.PowerPoint.TextRange
                subSecTextRange = subSecTextFrame.TextRange

                ' Example: BeforeSubSecNum "", SectionNumberString "2.1", AfterSubSecNum ")",
                ' BeforeSubSecTitle "- ", name "Setup" gives "2.1) - Setup", with no zero padding
                ' unlike sections.
                subSecTextRange.Text = PresentationAsTocItem.tocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.BeforeSubSecNum _
                                       & currentSubSection.SectionNumberString _
                                       & PresentationAsTocItem.tocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.AfterSubSecNum _
                                       & " " _
                                       & PresentationAsTocItem.tocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.BeforeSubSecTitle _
                                       & currentSubSection.Name
            Next

        End Sub

    End Class

End Namespace
