Namespace PowerpointToolbox.TOCV3
    ''' <summary>
    ''' Links the presentation's items into the agenda tree and numbers them: each subsection under
    ''' the section (or the subsection one level up) before it, each slide under the section and
    ''' subsection it follows. Numbered sections and appendices are counted apart, each with its own
    ''' numbering options; subsections are counted within their parent.
    ''' </summary>
    Public Class TocTreeBuilder
        Private ReadOnly _toc As IPresentationAsTocItem
        Private ReadOnly _shapeDAL As ShapeDAL

        Public Sub New(toc As IPresentationAsTocItem, shapeDAL As ShapeDAL)
            _toc = toc
            _shapeDAL = shapeDAL
        End Sub

        Public Sub BuildTocTreeFromTocItems()
            Dim options = _toc.tocOptions
            Dim presentationChildren = DirectCast(_toc, TocItem).Children
            presentationChildren.Clear()

            Dim sectionCount = 0
            Dim appendixCount = 0
            Dim currentSection As Section = Nothing
            ' The open subsection of each level: index 0 holds level 1.
            Dim openSubSections As New List(Of SubSection)
            Dim childCounts As New Dictionary(Of Section, Integer)

            For Each item In _toc.TocItems
                Select Case item.Type
                    Case TocItem.TocItemType.Section
                        currentSection = DirectCast(item, Section)
                        currentSection.Children = New List(Of Tools.UI.CustomTreeView.Item)
                        openSubSections.Clear()
                        Dim numbering = If(currentSection.IsAppendix, options?.NumberingOptionForAppendix, options?.NumberingOption)
                        If currentSection.IsNumbered Then
                            If currentSection.IsAppendix Then appendixCount += 1 Else sectionCount += 1
                            currentSection.SectionNumber = If(currentSection.IsAppendix, appendixCount, sectionCount)
                        Else
                            currentSection.SectionNumber = 0
                        End If
                        If numbering IsNot Nothing Then numbering.UpdateSectionNumberString(currentSection) Else currentSection.SectionNumberString = ""
                        presentationChildren.Add(currentSection)

                    Case TocItem.TocItemType.SubSection
                        Dim subSection = DirectCast(item, SubSection)
                        subSection.Children = New List(Of Tools.UI.CustomTreeView.Item)
                        Dim depth = Math.Max(1, Math.Min(subSection.SubSectionLevel, openSubSections.Count + 1))
                        Dim parent As Section = If(depth = 1, currentSection, openSubSections(depth - 2))
                        subSection.ParentSection = parent
                        While openSubSections.Count >= depth
                            openSubSections.RemoveAt(openSubSections.Count - 1)
                        End While
                        openSubSections.Add(subSection)

                        If parent IsNot Nothing Then
                            Dim count = If(childCounts.ContainsKey(parent), childCounts(parent), 0) + 1
                            childCounts(parent) = count
                            subSection.SectionNumber = count
                            parent.Children.Add(subSection)
                        Else
                            subSection.SectionNumber = 0
                            presentationChildren.Add(subSection)
                        End If
                        Dim root As Section = If(openSubSections.Count > 0 AndAlso currentSection IsNot Nothing, currentSection, Nothing)
                        Dim numbering = If(root IsNot Nothing AndAlso root.IsAppendix, options?.NumberingOptionForAppendix, options?.NumberingOption)
                        If numbering IsNot Nothing Then numbering.UpdateSubSectionNumberString(subSection) Else subSection.SectionNumberString = ""

                    Case TocItem.TocItemType.Slide
                        Dim slideItem = DirectCast(item, SlideAsTocItem)
                        slideItem.ParentSection = currentSection
                        slideItem.ParentSubSection = openSubSections.LastOrDefault()
                        Dim parentItem As Section = If(slideItem.ParentSubSection, currentSection)
                        If parentItem IsNot Nothing Then parentItem.Children.Add(slideItem) Else presentationChildren.Add(slideItem)
                End Select
            Next
        End Sub
    End Class
End Namespace
