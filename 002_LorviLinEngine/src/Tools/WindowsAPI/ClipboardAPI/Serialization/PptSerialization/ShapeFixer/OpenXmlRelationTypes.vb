Namespace Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization.ShapeFixer
    ''' <summary>
    ''' The kinds of relationship a slide and its shapes hold. Each name is the last segment of its
    ''' type's address, as in ".../2006/relationships/image".
    ''' </summary>
    Public NotInheritable Class OpenXmlRelationTypes
        Public Enum Types
            Unknown
            SlideLayout
            NotesSlide
            Tags
            Image
            Hyperlink
            Chart
            OleObject
            Package
            Media
            Video
            Audio
            DiagramData
            DiagramLayout
            DiagramQuickStyle
            DiagramColors
            DiagramDrawing
        End Enum

        Private Sub New()
        End Sub

        ''' <summary>The kind named by the type's address; an address of another kind gives Unknown.</summary>
        Public Shared Function ToRelationshipType(typeSchema As String) As Types
            Dim lastSegment As String = typeSchema.Substring(typeSchema.LastIndexOf("/"c) + 1)
            Dim type As Types
            If [Enum].TryParse(lastSegment, True, type) Then
                Return type
            End If
            Return Types.Unknown
        End Function
    End Class
End Namespace
