' Prepares a capture in Word. It checks that a Word window is open and keeps a copy of the current
' selection range. It then returns a callback that later inserts a screenshot bitmap at that
' range, scaled by the result's zoom factor, through the shape service.
Imports Microsoft.Office.Interop.Word
Imports LorviLin.Engine.PowerBiV2.Exceptions
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports LorviLin.Engine.Report.Common
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeShape

Namespace PowerBiV2.Service.Word
    Public Class CaptureService
        Implements ICaptureService(Of IShape)

        Private ReadOnly _shapeService As IShapeService

        Public Sub New(shapeService As IShapeService)
            _shapeService = shapeService
        End Sub

        Public Function Capture() As Func(Of ScreenshotResult, IShape) Implements ICaptureService(Of IShape).Capture
            If Not IsDocumentOpen() Then
                Throw New NoOpenDocumentException()
            End If

            ' The range is taken before the screenshot exists, so the bitmap lands where the
            ' selection was when the capture started.
            Dim initialSelectionRange = CaptureOrReuse()

            Return Function(result) _shapeService.InsertScaledBitmap(initialSelectionRange, result.Bitmap, result.ZoomFactor)
        End Function

        Private Shared Function CaptureOrReuse() As Range
            ' Duplicate gives a separate range, so later selection changes do not move the
            ' insertion point.
            Return Engine.Word.Application.Selection.Range.Duplicate
        End Function

        Private Shared Function IsDocumentOpen() As Boolean
            Try
                ' Any exception while reading the active window counts as no open document.
                Return Engine.Word.ActiveWindow IsNot Nothing
            Catch
                Return False
            End Try
        End Function
    End Class
End Namespace
