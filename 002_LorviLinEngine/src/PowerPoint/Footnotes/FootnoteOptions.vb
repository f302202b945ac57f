' Stores presentation-wide footnote settings as JSON in a presentation tag and reads them back.
' GetFootnoteOptions deserializes the tag, SetFootnoteOptions serializes and writes it, and
' EnableFootnotes combines them as a read-modify-write. FootnoteShapeOptions takes a per-shape
' copy of the Multiline setting.
Imports Microsoft.Office.Interop.PowerPoint
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes

Namespace PowerPoint.Footnotes
    Public Module FootnoteOptions
        Private Const FootnoteOptionsTag As String = "LORVILINFOOTNOTEOPTIONS"

        Public Sub SetFootnoteOptions(presentation As Presentation, presentationFootnotesOptions As PresentationFootnotesOptions)
            presentation.Tags.Add(FootnoteOptionsTag, JsonConvert.SerializeObject(presentationFootnotesOptions))
        End Sub

        Public Sub EnableFootnotes(presentation As Presentation)
            Dim options As PresentationFootnotesOptions = FootnoteOptions.GetFootnoteOptions(presentation)
            ' Writing only when the flag was off avoids rewriting the tag, and because the whole
            ' object is serialized again, Multiline keeps its stored value.
            If Not options.Enabled Then
                options.Enabled = True
                FootnoteOptions.SetFootnoteOptions(presentation, options)
            End If
        End Sub

        Public Function GetFootnoteOptions(presentation As Presentation) As PresentationFootnotesOptions
            Dim options = JsonConvert.DeserializeObject(Of PresentationFootnotesOptions)(presentation.Tags(FootnoteOptionsTag))
            ' If deserialization gives Nothing, a new object with both flags False is returned, so
            ' callers never receive Nothing.
            If options Is Nothing Then Return New PresentationFootnotesOptions
            Return options
        End Function

        <Serializable>
        <SerializedIn("FootnoteOptions", Method.TagList, "Presentation tags")>
        Public Class PresentationFootnotesOptions
            Public Multiline As Boolean = False
            Public Enabled As Boolean = False
        End Class

        Public Class FootnoteShapeOptions
            Public Multiline As Boolean


            ''' <summary>
            ''' Do not call. For serialization purposes only
            ''' </summary>
            Friend Sub New()
            End Sub

            ''' <summary>
            ''' Copies the Boolean once, so later changes to the presentation options do not affect
            ''' this shape.
            ''' </summary>
            Public Sub New(presentationOptions As PresentationFootnotesOptions)
                Multiline = presentationOptions.Multiline
            End Sub
        End Class

    End Module
End Namespace
