' Records which presentations a slide migration went from and to, by full name, together with the
' slide IDs on each side. It can also find the source presentation again among the open ones.
Imports System.Windows.Threading
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.PowerPoint.ConversionTools
Imports LorviLin.Engine.PowerPoint.SlideConverter.Models

Namespace PowerPoint.SlideConverter.Models
    Public Class MigrationBetweenPresentationsReport
        Public ReadOnly SourceFullName As String
        Public ReadOnly SourceSlidesID As Integer()
        Public ReadOnly DestinationFullName As String
        Public ReadOnly DestinationSlidesID As Integer()

        Public Sub New(sourceFullName As String,
                       destinationFullName As String,
                       sourceSlidesID As Integer(),
                       destinationSlidesID As Integer())
            Me.SourceFullName = sourceFullName
            Me.DestinationFullName = destinationFullName
            Me.SourceSlidesID = sourceSlidesID
            Me.DestinationSlidesID = destinationSlidesID
        End Sub

        Public Function GetSourcePresentation(app As Microsoft.Office.Interop.PowerPoint.Application) As Microsoft.Office.Interop.PowerPoint.Presentation
            Dim opened As IEnumerable(Of Microsoft.Office.Interop.PowerPoint.Presentation) = app.PresentationsWithWindow(True)
            ' First throws InvalidOperationException if no presentation returned by
            ' PresentationsWithWindow(True) has a FullName equal to SourceFullName, for example
            ' after the source was closed or saved under another name.
            Return opened.First(Function(pres) pres.FullName = SourceFullName)
        End Function
    End Class
End Namespace
