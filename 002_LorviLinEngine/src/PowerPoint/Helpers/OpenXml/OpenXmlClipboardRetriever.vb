Imports System.IO
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.Serialization

Namespace PowerPoint.Helpers.OpenXml
    ''' <summary>
    ''' Gets the Open XML package of slides by copying them: PowerPoint puts copied slides on the
    ''' clipboard as a whole presentation package.
    ''' </summary>
    Public Class OpenXmlClipboardRetriever
        Implements IOpenXmlRetriever

        ''' <summary>The clipboard format in which PowerPoint puts copied slides as a package.</summary>
        Public Const SlidesPackageFormat As String = "PowerPoint 14.0 Slides Package"

        Public Function GetOpenXml(slideRange As Microsoft.Office.Interop.PowerPoint.SlideRange) As Task(Of MemoryStream) Implements IOpenXmlRetriever.GetOpenXml
            Return ClipboardWrapper.CopyPasteFunctionAsync(Function() CopyAndRead(Sub() slideRange.Copy()))
        End Function

        Public Function GetOpenXml(slide As Microsoft.Office.Interop.PowerPoint.Slide) As MemoryStream Implements IOpenXmlRetriever.GetOpenXml
            Return ClipboardWrapper.CopyPasteFunction(Function() CopyAndRead(Sub() slide.Copy()))
        End Function

        ''' <summary>A writable copy of the package, so the caller may open and edit it.</summary>
        Private Shared Function CopyAndRead(copy As Action) As MemoryStream
            copy()
            Dim package As New MemoryStream()
            Using clipboardStream = ClipboardSerializer.Read(SlidesPackageFormat)
                clipboardStream.CopyTo(package)
            End Using
            package.Position = 0
            Return package
        End Function
    End Class
End Namespace
