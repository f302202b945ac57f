' Exposes a Word document to the checker through IContentProvider. It hands out wrapped copies of
' the main text, footnote, endnote and text-frame story ranges. It also brackets a computation by
' turning screen updating off and back on. Each interface member is a private shim that forwards
' to a Friend method with the same purpose, so code in the assembly can call either one. Callers
' are expected to call PrepareDocForComputations before the work and RestoreDocAfterComputations
' after it.
Imports Microsoft.Office.Interop

Namespace WordToolbox.SmartCheck

    Partial Friend Class WordContentProvider
        Implements IContentProvider

        Private ReadOnly _doc As MsWord.Document

        Public ReadOnly Property Document As MsWord.Document
            Get
                Return _doc
            End Get
        End Property

        Friend Function GetAllRanges() As List(Of WordRangeWrapper)
            Dim wordWrappers As New List(Of WordRangeWrapper)
            ' Only these story kinds are checked; any other story type returned by StoryRanges is
            ' skipped.
            Dim storyTypes As New List(Of MsWord.WdStoryType) From {
                MsWord.WdStoryType.wdMainTextStory,
                MsWord.WdStoryType.wdFootnotesStory,
                MsWord.WdStoryType.wdEndnotesStory,
                MsWord.WdStoryType.wdTextFrameStory
            }
            For Each rng As MsWord.Range In _doc.StoryRanges
                If storyTypes.Contains(rng.StoryType) Then
                    ' Duplicate gives each wrapper its own range object, so moving a wrapper later
                    ' does not change the collection's item.
                    wordWrappers.Add(New WordRangeWrapper(rng.Duplicate))
                End If
            Next
            Return wordWrappers
        End Function
        Private Function GetAllRanges1() As List(Of WordRangeWrapper) Implements IContentProvider.GetAllRanges
            Return GetAllRanges()
        End Function

        Friend Sub PrepareDocForComputations()
            _doc.Application.ScreenUpdating = False
        End Sub
        Private Sub PrepareDocForComputations1() Implements IContentProvider.PrepareDocForComputations
            PrepareDocForComputations()
        End Sub

        Friend Sub RestoreDocAfterComputations()
            _doc.Application.ScreenUpdating = True
            ' Besides restoring the display, this tells the engine that warning computation has
            ' ended; preparing makes no matching engine call.
            Engine.Word.TryToComputeWarningsEnd()
        End Sub
        Private Sub RestoreDocAfterComputations1() Implements IContentProvider.RestoreDocAfterComputations
            RestoreDocAfterComputations()
        End Sub

        Friend Sub New(doc As MsWord.Document)
            _doc = doc
        End Sub

    End Class
End Namespace
