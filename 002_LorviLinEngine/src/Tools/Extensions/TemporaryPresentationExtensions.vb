Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.Extensions
    Public Module TemporaryPresentationExtensions

        ''' <summary>
        ''' True for a temporary copy the engine opened itself (Tools.TemporaryDocument.TemporaryPresentation).
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function IsTemporaryPresentation(presentation As Presentation) As Boolean
            Return TemporaryDocument.TemporaryPresentation.IsOpenCopy(presentation)
        End Function

    End Module
End Namespace
