Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.Extensions

    ''' <summary>
    ''' AutoSaveOn of a presentation, which the interop wrapper doesn't cover, as the workbook's
    ''' SafeGetAutoSave and SafeSetAutoSave read and write it.
    ''' </summary>
    <HideModuleName>
    Public Module PptPresentationAutoSaveExtensions

        ''' <summary>False when the property can't be read.</summary>
        <Extension()>
        Public Function SafeGetAutoSave(presentation As Presentation) As Boolean
            Try
                Return DirectCast(CObj(presentation).AutoSaveOn, Boolean)
            Catch
                Return False
            End Try
        End Function

        <Extension()>
        Public Sub SafeSetAutoSave(presentation As Presentation, value As Boolean)
            Try
                CObj(presentation).AutoSaveOn = value
            Catch
            End Try
        End Sub
    End Module
End Namespace
