' Writes one fixed OLE color value into a PowerPoint ColorFormat as a direct RGB setting, with no
' theme link.
Imports PPT = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorReplacement.ColorApplier

    Public Class RgbColorApplier
        Implements IColorApplier

        Private ReadOnly _ole As Integer

        Public Sub New(ByVal ole As Integer)
            _ole = ole
        End Sub

        Public Sub ApplyOn(ByVal colorformat As PPT.ColorFormat) Implements IColorApplier.ApplyOn
            colorformat.RGB = _ole
        End Sub
    End Class
End Namespace
