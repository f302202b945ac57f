' Reads and writes the metadata that marks a PowerPoint slide as coming from the V2 library, kept
' as slide tags whose names may carry a prefix. An instance is either built from known values and
' written with Save, or filled from a slide's tags by GetInformation. The same tag set can exist
' twice on one slide: once unprefixed, and once under the "LINKED" prefix that AsLinkedSlideInfo
' produces. Readers first check that the three required tags exist and return Nothing when they
' are absent or cannot be parsed. ClearEditionInformation removes both sets.
Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerpointToolbox
Imports LorviLin.Common
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Extensions

Namespace LibraryV2.Insert.Slides
    ''' <summary>
    ''' Value object for one slide's library metadata; Equals and GetHashCode compare the eight
    ''' public properties only.
    ''' </summary>
    <Serializable>
    <SerializedInAttribute("library (V2) `Content.json` files", Method.Serialization)>
    <SerializedInAttribute("Slide Tags", Method.Cache)>
    Public Class LibrarySlideInfo
        ''' <summary>
        ''' Prepended directly to every tag name of the linked copy, so the name tag becomes
        ''' "LINKEDLorviLinSlideLibItemName".
        ''' </summary>
        Private Const LinkedSlideTagPrefix As String = "LINKED"
        ''' <summary>
        ''' Fixed at construction; every AddTag and ReadTag call on this instance uses it, so one
        ''' instance only ever touches one tag set.
        ''' </summary>
        Private ReadOnly _prefix As String
        ''' <summary>
        ''' One-based position of the slide within the inserted deck, as SlideTagger assigns it;
        ''' stays 0 when the stored tag is missing or not numeric.
        ''' </summary>
        Property IndexInSlideDeck As Int32
        Property SlideName As String
        ''' <summary>
        ''' Stored as ticks; a value read back always has DateTimeKind.Utc, whatever Kind it had
        ''' when saved.
        ''' </summary>
        Property EditionDate As Date
        ''' <summary>
        ''' Nothing when no insertion id was recorded; all slides tagged in one
        ''' SlideTagger.TagSlides call share the same value.
        ''' </summary>
        Property InsertionId As Guid?
        Property LastEditor As String
        Property StoredItemId As String
        Property LocationInLibV2 As String
        Property IsIndividualSlide As Boolean

        ''' <summary>
        ''' Full constructor used when tagging slides; the prefix defaults to empty, so Save writes
        ''' the unprefixed tag set unless a prefix is given.
        ''' </summary>
        Public Sub New(slideName As String, lastEditor As String, editionDate As Date, insertionId As Guid?,
                       indexInSlideDeck As Integer, storedItemId As String, locationInLibV2 As String,
                       isIndividualSlide As Boolean, Optional prefix As String = "")
            Me.New(prefix)
            Me.SlideName = slideName
            Me.LastEditor = lastEditor
            Me.EditionDate = editionDate
            Me.InsertionId = insertionId
            Me.IndexInSlideDeck = indexInSlideDeck
            Me.StoredItemId = storedItemId
            Me.LocationInLibV2 = locationInLibV2
            Me.IsIndividualSlide = isIndividualSlide
        End Sub

        ''' <summary>
        ''' Creates an empty instance bound to a tag set; GetInformation fills its properties from
        ''' the tags afterwards.
        ''' </summary>
        Friend Sub New(prefix As String)
            _prefix = prefix
        End Sub

        Friend Sub New()
            Me.New(String.Empty)
        End Sub

        ''' <summary>
        ''' Copies every property into a new instance bound to the "LINKED" prefix, so its Save
        ''' writes a second tag set beside the unprefixed one. Equals ignores the prefix, so the
        ''' copy equals its source.
        ''' </summary>
        Public Function AsLinkedSlideInfo() As LibrarySlideInfo
            Return New LibrarySlideInfo(Me.SlideName, Me.LastEditor, Me.EditionDate, Me.InsertionId,
                                        Me.IndexInSlideDeck, Me.StoredItemId, Me.LocationInLibV2, Me.IsIndividualSlide,
                                        LinkedSlideTagPrefix)
        End Function

        ''' <summary>
        ''' Writes all eight properties under this instance's prefix; each value goes through
        ''' ToString, and GetInformation parses it back.
        ''' </summary>
        Friend Sub Save(slide As Slide)
            Dim tags = slide.Tags
            AddTag(tags, "LorviLinSlideLibItemName", Me.SlideName)
            AddTag(tags, "LorviLinSlideLibItemLastCreator", Me.LastEditor)
            AddTag(tags, "LorviLinSlideLibItemEditionDate", Me.EditionDate.Ticks.ToString)
            ' A Nullable with no value converts to an empty string, which GetInformation reads
            ' back as "no insertion id".
            AddTag(tags, "LorviLinSlideLibItemInsertionId", Me.InsertionId.ToString)
            AddTag(tags, "LorviLinSlideLibraryItemPartIndex", Me.IndexInSlideDeck.ToString)
            AddTag(tags, "LorviLinSlideLibraryItemID", Me.StoredItemId)
            AddTag(tags, "LorviLinStoredSlideLocation", Me.LocationInLibV2)
            AddTag(tags, "LorviLinIndividualSlide", Me.IsIndividualSlide.ToString)
        End Sub

        ''' <summary>
        ''' True only when the unprefixed required tags are present and the individual-slide tag,
        ''' read with the given prefix, converts to true.
        ''' </summary>
        Public Shared Function IsIndividualSlideFromLibrary(slide As Slide, prefix As String) As Boolean
            Dim info = New LibrarySlideInfo(prefix)
            Return LibrarySlideInfo.ExistsOnSlide(slide, String.Empty) AndAlso info.ReadTag(slide.Tags, "LorviLinIndividualSlide").ToBoolean
        End Function

        ''' <summary>
        ''' A slide counts as tagged only when the edition date, last creator and name tags all
        ''' exist under the prefix; these are the values GetInformation needs. Any exception from
        ''' the tag lookup yields False.
        ''' </summary>
        Private Shared Function ExistsOnSlide(slide As Slide, prefix As String) As Boolean
            Try
                Return LibrarySlideInfo.SlideHasTag(slide, "LorviLinSlideLibItemEditionDate", prefix) _
                    AndAlso LibrarySlideInfo.SlideHasTag(slide, "LorviLinSlideLibItemLastCreator", prefix) _
                    AndAlso LibrarySlideInfo.SlideHasTag(slide, "LorviLinSlideLibItemName", prefix)
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Strips both the unprefixed and the "LINKED" tag sets, so neither GetInformation nor
        ''' GetLinkedSlideInformation finds anything afterwards.
        ''' </summary>
        Friend Shared Sub ClearEditionInformation(slide As Slide)
            LibrarySlideInfo.RemoveTags(slide, String.Empty)
            LibrarySlideInfo.RemoveTags(slide, LinkedSlideTagPrefix)
        End Sub

        ''' <summary>
        ''' Removes every name Save writes, plus "LorviLinLibItemTags", which Save never writes.
        ''' </summary>
        Private Shared Sub RemoveTags(slide As Slide, prefix As String)
            LibrarySlideInfo.RemoveTag(slide, "LorviLinSlideLibItemEditionDate", prefix)
            LibrarySlideInfo.RemoveTag(slide, "LorviLinSlideLibItemLastCreator", prefix)
            LibrarySlideInfo.RemoveTag(slide, "LorviLinSlideLibItemName", prefix)
            LibrarySlideInfo.RemoveTag(slide, "LorviLinSlideLibraryItemPartIndex", prefix)
            LibrarySlideInfo.RemoveTag(slide, "LorviLinSlideLibItemInsertionId", prefix)
            LibrarySlideInfo.RemoveTag(slide, "LorviLinSlideLibraryItemID", prefix)
            LibrarySlideInfo.RemoveTag(slide, "LorviLinStoredSlideLocation", prefix)
            LibrarySlideInfo.RemoveTag(slide, "LorviLinLibItemTags", prefix)
            LibrarySlideInfo.RemoveTag(slide, "LorviLinIndividualSlide", prefix)
        End Sub

        ''' <summary>
        ''' Returns the unprefixed metadata, or Nothing when the required tags are missing or cannot
        ''' be parsed.
        ''' </summary>
        Public Shared Function GetInformation(slide As Slide) As LibrarySlideInfo
            If LibrarySlideInfo.ExistsOnSlide(slide, String.Empty) Then
                Return LibrarySlideInfo.GetInformation(slide, String.Empty)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Same as GetInformation, but for the tag set written by an instance from
        ''' AsLinkedSlideInfo.
        ''' </summary>
        Public Shared Function GetLinkedSlideInformation(slide As Slide) As LibrarySlideInfo
            If LibrarySlideInfo.ExistsOnSlide(slide, LinkedSlideTagPrefix) Then
                Return LibrarySlideInfo.GetInformation(slide, LinkedSlideTagPrefix)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' The date tag must hold an Int64 tick count and a non-empty insertion id must be a valid
        ''' Guid. Otherwise the exception is swallowed and the result is Nothing, not a partly
        ''' filled instance.
        ''' </summary>
        Private Shared Function GetInformation(slide As Slide, prefix As String) As LibrarySlideInfo
            Try
                Dim info = New LibrarySlideInfo(prefix)
                Dim tags = slide.Tags
                info.EditionDate = New Date(Convert.ToInt64(info.ReadTag(tags, "LorviLinSlideLibItemEditionDate")), DateTimeKind.Utc)
                info.LastEditor = info.ReadTag(tags, "LorviLinSlideLibItemLastCreator")
                info.SlideName = info.ReadTag(tags, "LorviLinSlideLibItemName")

                'Optional
                Dim indexInSlideDeck = info.ReadTag(tags, "LorviLinSlideLibraryItemPartIndex")
                ' TryParse sets the property to 0 when it fails, so a missing or non-numeric index
                ' leaves 0 instead of throwing.
                Int32.TryParse(indexInSlideDeck, info.IndexInSlideDeck)

                Dim insertionId = info.ReadTag(tags, "LorviLinSlideLibItemInsertionId")
                ' An empty tag, as written for a Nothing InsertionId, leaves InsertionId as
                ' Nothing.
                If String.IsNullOrEmpty(insertionId) Then
                Else
                    info.InsertionId = New Guid(insertionId)
                End If

                info.StoredItemId = info.ReadTag(tags, "LorviLinSlideLibraryItemID")
                info.LocationInLibV2 = info.ReadTag(tags, "LorviLinStoredSlideLocation")

                ' Unprefixed reads also accept the flag under the "LinkedLorviLinIndividualSlide"
                ' name; either tag being true makes the slide individual.
                If prefix = String.Empty Then
                    'Retrocompatibility with Change #785 - 13-12-2022
                    info.IsIndividualSlide = info.ReadTag(tags, "LorviLinIndividualSlide").ToBoolean _
                                             OrElse info.ReadTag(tags, "LinkedLorviLinIndividualSlide").ToBoolean
                Else
                    info.IsIndividualSlide = info.ReadTag(tags, "LorviLinIndividualSlide").ToBoolean
                End If


                Return info

            Catch
            End Try
            ' Reached only when a step above threw.
            Return Nothing
        End Function

        ''' <summary>
        ''' The prefix is concatenated with no separator, so under "LINKED" the flag tag is stored
        ''' as "LINKEDLorviLinIndividualSlide".
        ''' </summary>
        Private Sub AddTag(tags As Tags, tagName As String, value As String)
            tags.Add(_prefix & tagName, value)
        End Sub

        Private Function ReadTag(tags As Tags, tagName As String) As String
            Return tags.Item(_prefix & tagName)
        End Function

        Private Shared Function SlideHasTag(slide As Slide, tagName As String, prefix As String) As Boolean
            Return TagKeys.SlideTags.SlideHasTag(slide, prefix & tagName)
        End Function

        Private Shared Sub RemoveTag(slide As Slide, tagName As String, prefix As String)
            TagKeys.SlideTags.RemoveTag(slide, prefix & tagName)
        End Sub

        ''' <summary>
        ''' Tells a linked copy from a plain one by its prefix, the only field that Equals does not
        ''' compare.
        ''' </summary>
        Function IsLinkedSlideInfo() As Boolean
            Return _prefix = LibrarySlideInfo.LinkedSlideTagPrefix
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then Return False
            If obj Is Me Then Return True
            Dim objAsLibrarySlideInfo As LibrarySlideInfo = TryCast(obj, LibrarySlideInfo)
            If objAsLibrarySlideInfo Is Nothing Then Return False
            ' Requires the exact same runtime type, so an instance of a derived class never equals
            ' a base instance, even with identical values.
            Return (objAsLibrarySlideInfo.GetType Is Me.GetType) AndAlso
                Me.IndexInSlideDeck = objAsLibrarySlideInfo.IndexInSlideDeck AndAlso
                Me.SlideName = objAsLibrarySlideInfo.SlideName AndAlso
                Me.EditionDate = objAsLibrarySlideInfo.EditionDate AndAlso
                Me.InsertionId.Equals(objAsLibrarySlideInfo.InsertionId) AndAlso
                Me.LastEditor = objAsLibrarySlideInfo.LastEditor AndAlso
                Me.StoredItemId = objAsLibrarySlideInfo.StoredItemId AndAlso
                Me.LocationInLibV2 = objAsLibrarySlideInfo.LocationInLibV2 AndAlso
                Me.IsIndividualSlide = objAsLibrarySlideInfo.IsIndividualSlide
        End Function

        ''' <summary>
        ''' Mixes the same eight properties that Equals compares, treating a null string as 0, so
        ''' equal instances hash alike.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Dim hashCode As Integer = Me.IndexInSlideDeck
            hashCode = Me.SafeScramble(hashCode) Xor If(Me.SlideName IsNot Nothing, Me.SlideName.GetHashCode, 0)
            hashCode = (Me.SafeScramble(hashCode) Xor Me.EditionDate.GetHashCode)
            hashCode = (Me.SafeScramble(hashCode) Xor Me.InsertionId.GetHashCode)
            hashCode = Me.SafeScramble(hashCode) Xor If(Me.LastEditor IsNot Nothing, Me.LastEditor.GetHashCode, 0)
            hashCode = Me.SafeScramble(hashCode) Xor If(Me.StoredItemId IsNot Nothing, Me.StoredItemId.GetHashCode, 0)
            hashCode = Me.SafeScramble(hashCode) Xor If(Me.LocationInLibV2 IsNot Nothing, Me.LocationInLibV2.GetHashCode, 0)
            hashCode = Me.SafeScramble(hashCode) Xor Me.IsIndividualSlide.GetHashCode
            Return hashCode
        End Function

        ''' <summary>
        ''' Brings the value into ±5409278 before multiplying by 397, because 5409278 × 397 =
        ''' 2147483366 still fits in Int32. For example, 10000000 becomes 4590722 and then
        ''' 1822516634, whereas 10000000 × 397 would exceed Int32.MaxValue.
        ''' </summary>
        Private Function SafeScramble(hashCode As Integer) As Integer
            If hashCode > 5409278 Then
                hashCode = hashCode Mod 5409278
            End If

            If hashCode < -5409278 Then
                hashCode = hashCode Mod -5409278
            End If

            Return hashCode * 397
        End Function
    End Class
End Namespace
