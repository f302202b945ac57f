Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.Extensions
    ''' <summary>
    ''' Extensions for the notes of a PowerPoint <see cref="Slide"/>.
    ''' </summary>
    Public Module PptSlideNotesExtensions
        ''' <summary>
        ''' The text of the body placeholder of the slide's notes page, or an empty string when
        ''' the notes page has none.
        ''' </summary>
        <Extension>
        Public Function NoteText(slide As Slide) As String
            For Each placeholder As Shape In slide.NotesPage.Shapes.Placeholders
                If placeholder.PlaceholderFormat.Type = PpPlaceholderType.ppPlaceholderBody Then
                    Return placeholder.TextFrame.TextRange.Text
                End If
            Next
            Return String.Empty
        End Function

        ''' <summary>
        ''' Empties the body placeholder of the slide's notes page, when the slide has a notes page.
        ''' </summary>
        <Extension>
        Public Sub CleanNoteTextIfExists(slide As Slide)
            If slide.HasNotesPage <> Microsoft.Office.Core.MsoTriState.msoTrue Then Return
            For Each placeholder As Shape In slide.NotesPage.Shapes.Placeholders
                If placeholder.PlaceholderFormat.Type = PpPlaceholderType.ppPlaceholderBody Then
                    placeholder.TextFrame.TextRange.Text = String.Empty
                End If
            Next
        End Sub
    End Module
End Namespace
