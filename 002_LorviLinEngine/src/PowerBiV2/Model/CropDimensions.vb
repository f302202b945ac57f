' Holds four Single crop values for top, left, bottom and right, all set by the constructor. The
' class is serializable and marked for JSON exchange with TypeScript code.
Imports LorviLin.Common.Attributes

Namespace PowerBiV2.Model
    <Serializable>
    <SerializedIn("Exchanges with TypeScript", Method.Json, "")>
    Public Class CropDimensions
        Property Top As Single
        Property Left As Single
        Property Bottom As Single
        Property Right As Single

        Sub New(top As Single, left As Single, bottom As Single, right As Single)
            Me.Top = top
            Me.Left = left
            Me.Bottom = bottom
            Me.Right = right
        End Sub
    End Class
End Namespace
