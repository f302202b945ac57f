' Contract for an exported shape in Word, exposing its size, aspect-ratio lock, alternative text,
' owning application and containing range, plus deletion and release of its COM object.
Imports Microsoft.Office.Interop

Namespace ImportExcel.ExportedData
    Public Interface IExportedWordShape
        Inherits IExportedShape

        ReadOnly Property ShapeType As ExportedWordShapeType

        Property AlternativeText As String

        ReadOnly Property Application As MsWord.Application

        Property Height As Single

        Property LockAspectRatio As Boolean

        Property Width As Single

        ReadOnly Property ContainingRange As MsWord.Range

        Sub Delete()

        Sub ReleaseUnderlyingComObject()
    End Interface
End Namespace
