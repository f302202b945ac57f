' Strips the TOC tag from slides whose library item ID appears on a per-client blacklist. The
' manager is bound to one client code at construction; a client without an entry in the table is
' left untouched, and for the others each slide's library item ID tag is looked up in that
' client's set. Any failure while cleaning is logged and swallowed, so the caller never sees an
' exception from this cleanup.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerpointToolbox
Imports Microsoft.Office.Interop.PowerPoint

Namespace LibraryV2.Insert.Slides
    Public Class BlackListedTagManager

        Private Const ObmeniaClientCode As String = "Maz00046"
        Private ReadOnly _clientCode As String

        ''' <summary>
        ''' Maps a client code to the library slide IDs whose TOC tag must be removed; a client with
        ''' a key here has the cleanup turned on.
        ''' </summary>
        Private Shared ReadOnly BlacklistedIdsByClientCode As Dictionary(Of String, HashSet(Of String)) = New Dictionary(Of String, HashSet(Of String)) From {
            {
            ObmeniaClientCode,
            New HashSet(Of String) From {
            "a58588a8-a442-4b66-9373-0910f893b9b1",
            "b9b4a531-237c-41d9-ade6-b74d18440909",
            "82748c48-15f8-4e4d-b008-fd5af2cdc2d3",
            "eaf6ff85-d521-424c-b1c2-44d6e7bde954",
            "77c911b5-d8f4-49c8-a702-661f91a82186",
            "6e69d52b-c58d-4f4b-a86a-cbf4c2ff5cd1",
            "bce43091-5d40-418d-8cb2-5da126094483",
            "59277995-08c6-4884-8789-f39514023066",
            "014b3bb9-08d1-4078-84fc-16afa88b8576",
            "3dfe1dad-3303-4288-8577-9638b8005986",
            "3dde748c-4d16-4750-9a92-fa0ab10da2a3",
            "55ac0fbc-b6e9-4350-a829-7e5b7ae1e61d",
            "6f4edc47-f040-4f95-9f5b-ca382618300b",
            "9e9787de-9f33-4e11-96d0-0276413d2993",
            "795d5f0b-0d4e-47af-9052-01e39cb6988b",
            "30781a9a-9115-4138-9363-ceb3a09e8379",
            "dd079ffd-e274-4c80-9c2c-62f12698e178",
            "8a45bb20-ff0b-414f-9651-ea7844793690",
            "89a71090-29fe-4b23-af95-349797de0e54"
            }
            }
        }

        Public Sub New(clientCode As String)
            _clientCode = clientCode
        End Sub

        Public Sub CleanTOCTagsIfBlacklisted(slides As IReadOnlyList(Of Slide))
            Try
                ' Checked first so that IsBlackListed can index the dictionary without a
                ' missing-key error.
                If Not ClientHasBlacklistedSlides() Then
                    Return
                End If
                For Each slide As Slide In slides
                    If IsBlackListed(slide) Then
                        RemoveTocTag(slide)
                    End If
                Next
            Catch ex As Exception
                Log.Error("Could not clean TOC tags", ex)
            End Try
        End Sub

        Private Function ClientHasBlacklistedSlides() As Boolean
            Return BlacklistedIdsByClientCode.ContainsKey(_clientCode)
        End Function

        Private Function IsBlackListed(slide As Slide) As Boolean
            ' Membership is an exact, case-sensitive string match on the slide's library item ID
            ' tag, because the HashSet uses the default string comparer.
            Return BlacklistedIdsByClientCode(_clientCode).Contains(GetLibrarySlideId(slide))
        End Function

        Private Shared Function GetLibrarySlideId(slide As Slide) As String
            Return slide.Tags("LorviLinSlideLibraryItemID")
        End Function

        Private Shared Sub RemoveTocTag(slide As Slide)
            ' Logs the slide's own SlideID, not the library item ID that matched the blacklist.
            Log.Debug($"Removed TOC tag from slide with id={slide.SlideID}")
            TagKeys.SlideTags.RemoveTag(slide, "TOCSLIDE")
        End Sub
    End Class
End Namespace
