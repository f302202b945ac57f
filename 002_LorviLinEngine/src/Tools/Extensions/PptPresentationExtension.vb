Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.Extensions
    Public Module PptPresentationExtension
        ''' <summary>
        ''' True when the presentation cannot be edited: opened read-only or marked final.
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function IsProtected(presentation As Presentation) As Boolean
            Return presentation.ReadOnly = MsoTriState.msoTrue OrElse presentation.Final
        End Function
    End Module
End Namespace
