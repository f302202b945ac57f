' Collects the tag names stored on PowerPoint shapes, presentations and slides, grouped in nested
' classes by feature so that every reader and writer of a tag uses the same string. Beside the
' constants are small helpers that check, read or delete tags. The shape and slide checks
' uppercase the requested name and compare it with the stored names, while the presentation reads
' turn any failure into an absent value. Some groups reuse one string, such as NAME, so they
' address the same tag.
Imports LorviLin.Common.Attributes

Namespace PowerpointToolbox

    <SerializedInAttribute("PowerPoint Tags", Method.PersistentInPowerPoint, "")>
    Public Class TagKeys

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Shape-level keys and their lookup helpers; of the nested groups, only ExcelImport has a
        ''' method, which removes its own tags.
        ''' </summary>
        Public Class ShapesTags
            Private Sub New()
            End Sub

            ''' <summary>
            ''' Returns False for a Nothing shape or a shape whose tags cannot be read. The
            ''' requested name is uppercased and compared case-sensitively with each stored name, so
            ''' a match depends on stored names being upper case. The Tags collection is walked from
            ''' 1 to Count because it is one-based.
            ''' </summary>
            Public Shared Function IsFoundOnShape(ByVal shape As MsPowerPoint.Shape, ByVal tag As String) As Boolean
                If shape Is Nothing Then Return False
                Dim tags = TryGetTagsOrNothing(shape)
                If tags Is Nothing Then Return False
                Dim value As String

                tag = tag.ToUpper

                For i As Integer = 1 To tags.Count
                    value = tags.Name(i)

                    If tag = value Then
                        Return True
                    End If
                Next
                Return False
            End Function

            ''' <summary>
            ''' Returns Nothing when the shape's tags cannot be read; otherwise it returns whatever
            ''' the Tags indexer gives for the name, which is passed without uppercasing.
            ''' </summary>
            Public Shared Function GetTagOrNothing(shape As MsPowerPoint.Shape, tag As String) _
                As String
                Dim tags = TryGetTagsOrNothing(shape)
                Return If(tags Is Nothing, Nothing, tags(tag))
            End Function

            ''' <summary>
            ''' Any exception from reading Tags is swallowed and turned into Nothing, so callers
            ''' treat such shapes as untagged. The attribute keeps the debugger from stopping on
            ''' that exception under Just My Code.
            ''' </summary>
            <DebuggerNonUserCode()>
            Private Shared Function TryGetTagsOrNothing(shape As MsPowerPoint.Shape) _
                As MsPowerPoint.Tags
                Try
                    Return shape.Tags
                Catch
                    Return Nothing
                End Try
            End Function

            Friend Class Toc
                ''' <summary>
                ''' Shares the string with TocTemplateShape.ID and SlideTags.Toc.SectionName, so all
                ''' three read and write one tag.
                ''' </summary>
                Friend Const TitleSlideContentShapes = "NAME"
                Public Const BuildTocShapeTag As String = "TOCSHAPE"
                Public Const BuildTocShapeTagSlideIndex As String = "SLIDEINDEX"
                ''' <summary>
                ''' Has the same value as SlideTags.Toc.SubSectionLevel.
                ''' </summary>
                Public Const SubSectionLevel As String = "SUBSECTIONLEVEL"

                Private Sub New()
                End Sub

                Friend Class TocTemplateShape

                    Friend Const ID As String = "NAME"
                    Friend Const Name As String = "TOCTEMPLATESHAPENAME"
                    Friend Const ShapeType As String = "SHAPETYPE"
                    Friend Const DESCRIPTION As String = "TOCTEMPLATESHAPEDESCRIPTION"
                End Class
            End Class

            ''' <summary>
            ''' These names are mixed case, so IsFoundOnShape uppercases them before comparing. The
            ''' slide-level library keys live in SlideTags.Libraries and use different strings.
            ''' </summary>
            Friend Class Library
                Friend Const LibShapeTagName As String = "LORVILINSHAPELIBITEMID"
                Friend Const EditionDateTagName As String = "LorviLinShapeLibItemEditionDate"
                Friend Const LastEditorTagName As String = "LorviLinShapeLibItemLastCreator"
                Friend Const ItemTagName As String = "LorviLinShapeLibItemName"
                Friend Const LocationTagName As String = "LorviLinStoredShapeLocation"
            End Class

            Friend Class ContentSource
                Friend Const ContentSourceNameTagName As String = "LorviLin_Generated_Content_Source_Name"
                Friend Const ContentSourcePathTagName As String = "LorviLin_Generated_Content_Source_Path"
                Friend Const ContentItemNameTagName As String = "LorviLin_Generated_Content_Item_Name"
                Friend Const ContentItemIdTagName As String = "LorviLin_Generated_Content_Item_ID"
                Friend Const ModificationDateTagName As String = "LorviLin_Generated_Content_Item_Modification_Date"
            End Class

            Public Class PowerBi
                Friend Const LinkShapeTag As String = "LORVILIN_POWERBI_LINK"
            End Class

            Friend Class Competitors
                Friend Const ThinkCellTag = "THINKCELLSHAPEDONOTDELETE"
            End Class

            Public Class ExcelImport
                Public Const ImportIdTag As String = "IMPORTID"
                Public Const LastWbTag As String = "WbLast"
                Public Const UpdateDateTag As String = "Last Update Date"
                Public Const LastUserNameTag As String = "User Name"
                Public Const ExportType As String = "Type"
                Public Const SourceNameTag As String = "SourceName"
                Public Const SheetIdTag As String = "SheetId"
                Public Const SecondaryIDTag As String = "IMPORTID2"
                Public Const AdditionalInfoTag As String = "ADDITIONALINFO"
                Public Const PictureAppearanceTag As String = "PICTUREAPPEARANCE"
                Public Const HiddenRangeGuidTag As String = "HIDDENRANGE"
                Public Const NoResizeOnUpdate As String = "NoResizeOnUpdate"
                Public Const TemporaryShape As String = "TEMPORARYSHAPE"

                ''' <summary>
                ''' Deletes eleven of the import tags through shape.Tags directly, so a failure to
                ''' read the tags is not caught here as it is in TryGetTagsOrNothing.
                ''' NoResizeOnUpdate and TemporaryShape are not in the list and stay on the shape.
                ''' </summary>
                Public Shared Sub RemoveAllExportTags(shape As MsPowerPoint.Shape)
                    Dim listOfTags As List(Of String) = New List(Of String) _
                        From {
                            ImportIdTag, AdditionalInfoTag, ExportType, LastUserNameTag, LastWbTag,
                            UpdateDateTag, SecondaryIDTag, SourceNameTag, SheetIdTag, PictureAppearanceTag,
                            HiddenRangeGuidTag
                        }
                    listOfTags.ForEach(Sub(tagName) shape.Tags.Delete(tagName))
                End Sub
            End Class

            Friend Class Freezer
                Friend Const IdTagName As String = "LORVILINSHAPEFROZENID"
                Friend Const IsFreezedCopyTagName As String = "LORVILINSHAPEISFROZEN"
            End Class

            'Warning ! a manual copy from LorviLin Studio\TagKeys
            Friend Class StudioShapeFreezer
                Friend Const IsFrozenShape As String = "LORVILIN_STUDIO_FROZEN_SHAPE"
            End Class

            Friend Class Print
                Friend Const FacingPageVisualHelp As String = "LorvilinPrintFacingPageVisualHelp"
            End Class
        End Class

        ''' <summary>
        ''' Holds keys stored on the presentation itself rather than on its shapes or slides.
        ''' </summary>
        Friend Class PresentationTags
            Friend Const LorviLinVersion As String = "LorviLinVersion"

            Private Sub New()
            End Sub

            ''' <summary>
            ''' Returns True only when the read succeeds and gives a non-empty string. A tag set to
            ''' an empty string counts as absent, and any exception gives False.
            ''' </summary>
            Public Shared Function IsFoundOnPres(pres As MsPowerPoint.Presentation, tagKey As String) As Boolean
                Try
                    Dim tags = pres.Tags
                    Dim existingtag = tags(tagKey)

                    If String.IsNullOrEmpty(existingtag) Then
                        Return False
                    End If

                    Return True
                Catch
                    'remove not existing tag warning
                End Try
                Return False
            End Function

            ''' <summary>
            ''' Returns the stored value, or an empty string when the read fails, so a caller cannot
            ''' tell a failed read from an empty value.
            ''' </summary>
            Public Shared Function GetFromPres(pres As MsPowerPoint.Presentation, tagKey As String) As String
                Try
                    Dim tags = pres.Tags
                    Return tags(tagKey)
                Catch
                    'remove not existing tag warning
                End Try
                Return ""
            End Function

            Friend Class Template
                Friend Const ID As String = "LORVILIN"
                Friend Const CompatID As String = "LORVILINCompatibilityID"
                Friend Const TemplateShortName As String = "TemplateShortNameTag"
                Friend Const TemplateFullName As String = "TemplateFullNameTag"
                Friend Const TemplateDetails As String = "TemplateDetailsTag"

                Private Sub New()
                End Sub
            End Class

            Friend Class Footers
                Private Sub New()
                End Sub

                Friend Const FooterScriptTag As String = "FooterScript"
                Friend Const DateScriptTag As String = "DateScript"
            End Class

            Friend Class Toc
                Friend Const AlgoID As String = "LorviLinTocAlgoID"

                Friend Const Options As String = "LorviLinTocOptions"

                Private Sub New()
                End Sub

                Friend Class Master

                    Private Sub New()
                    End Sub

                    Friend Class Hiding
                        Friend Const HideTOC As String = "HideTOC"

                        Private Sub New()
                        End Sub
                    End Class
                End Class
            End Class

            ''' <summary>
            ''' These are presentation-wide print keys; the facing-page markers for slides are in
            ''' SlideTags.Print, and the marker for shapes is in ShapesTags.Print.
            ''' </summary>
            Friend Class Print
                Friend Const TwoSides As String = "LorviLinPrintTwoSides"
                Friend Const UseAutogeneratedFacingPageLayout As String = "LorviLinPrintUseAutogeneratedFacingPageLayout"
                Friend Const FacingPagesLayout As String = "LorviLinPrintFacingPagesLayout"
                Friend Const FacingPagesDesign As String = "LorviLinPrintFacingPagesDesign"
                Friend Const BlankFacingPagesLayout As String = "LorviLinPrintBlankFacingPagesLayout"
                Friend Const BlankFacingPagesDesign As String = "LorviLinPrintBlankFacingPagesDesign"
                Friend Const RemoveRedundantSections As String = "LorviLinPrintRemoveRedundantSections"
            End Class

            'We place here properties prefixes that we want to keep for LorviLin Studio (They are linked to the property tags in the template.
            Friend Class Studio
                Friend Const ColumnsNumber As String = "ColumnsNumber"
                Friend Const ColumnsGutter As String = "ColumnsGutter"
                Friend Const RowsNumber As String = "RowsNumber"
                Friend Const RowsGutter As String = "RowsGutter"
                Friend Const SameMargin As String = "UniqueMargin"
                Friend Const TopMargin As String = "TopMargin"
                Friend Const LeftMargin As String = "LeftMargin"
                Friend Const BottomMargin As String = "BottomMargin"
                Friend Const RightMargin As String = "RightMargin"
                Friend Const MarginSizeUnit As String = "MarginSizeUnit"
            End Class
        End Class

        Friend Class SlideTags
            Public Sub New()
            End Sub

            ''' <summary>
            ''' Returns False when either argument is Nothing; the slide is passed ByRef but never
            ''' reassigned. The name is uppercased and compared case-sensitively with each stored
            ''' name, as in ShapesTags.IsFoundOnShape.
            ''' </summary>
            Public Shared Function SlideHasTag _
                (ByRef sli As MsPowerPoint.Slide, ByVal tagName As String) _
                As Boolean
                If sli Is Nothing OrElse tagName Is Nothing Then Return False
                Dim VariTag As String
                Dim TagsMain As MsPowerPoint.Tags

                tagName = tagName.ToUpper()
                TagsMain = sli.Tags

                For kk = 1 To TagsMain.Count
                    VariTag = TagsMain.Name(kk)

                    If VariTag = tagName Then
                        Return True
                    End If
                Next kk

                Return False
            End Function

            ''' <summary>
            ''' Does nothing when either argument is Nothing. Otherwise it uppercases the name,
            ''' matching how SlideHasTag compares names, and deletes that tag from the slide.
            ''' </summary>
            Public Shared Sub RemoveTag _
                (ByRef sli As MsPowerPoint.Slide, ByVal tagName As String)
                If sli Is Nothing OrElse tagName Is Nothing Then Return

                Dim TagsMain As MsPowerPoint.Tags

                tagName = tagName.ToUpper()

                TagsMain = sli.Tags

                TagsMain.Delete(tagName)
            End Sub

            ''' <summary>
            ''' These constants are Public inside a Friend class, so they are still reachable only
            ''' within the assembly.
            ''' </summary>
            <SerializedInAttribute("PowerPoint tags", Method.PersistentInPowerPoint, "")>
            Friend Class Libraries
                Public Const LibItemTags As String = "LorviLinLibItemTags"
                Public Const LibItemID As String = "LorviLinSlideLibraryItemID"
                Public Const IndexWithinLibItem As String = "LorviLinSlideLibraryItemPartIndex"
                Public Const LibItemEditionDate As String = "LorviLinSlideLibItemEditionDate"
                Public Const SlideDeckInsertionId As String = "LorviLinSlideLibItemInsertionId"
                Public Const LibItemLastEditor As String = "LorviLinSlideLibItemLastCreator"
                Public Const LibItemName As String = "LorviLinSlideLibItemName"
                Public Const LibItemLocation As String = "LorviLinStoredSlideLocation"
                Public Const IsIndividualSlide As String = "LorviLinIndividualSlide"
                Public Const IsLinkedIndividualSlide As String = "LinkedLorviLinIndividualSlide"
                Friend Const IsSlideLocked As String = "LorviLinIsSlideLocked"
            End Class

            ''' <summary>
            ''' SectionName repeats the shared NAME key and SubSectionLevel repeats the shape-level
            ''' one. The two mixed-case keys still match because SlideHasTag and RemoveTag uppercase
            ''' the names they are given.
            ''' </summary>
            Friend Class Toc
                Public Const Section As String = "SECTION"
                Public Const SubSection As String = "SUBSECTION"
                Public Const SubSectionLevel As String = "SUBSECTIONLEVEL"
                Public Const TocSlide As String = "TOCSLIDE"
                Public Const SectionName As String = "NAME"
                Public Const SectionIsUnNumbered As String = "Ups_UnNumberedSection"
                Public Const SectionIsAppendices As String = "Ups_IsAppendices"
            End Class

            Friend Class Print
                Friend Const FacingPage As String = "LorviLinPrintFacingPage"
                Friend Const AutogeneratedFacingPage As String = "LorviLinPrintAutogeneratedFacingPage"
            End Class
        End Class
    End Class
End Namespace
