' Hyperlink with a sub-address, screen tip, text and text range, classified as either a void or a
' non-void cross reference.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.CrossReferencing.Common.Interfaces
    Public Interface IHyperlink
        Property SubAddress() As String
        Property ScreenTip As String

        ReadOnly Property Text As String
        ReadOnly Property TextRange As TextRange
        ReadOnly Property IsNonVoidCrossReference As Boolean
        ReadOnly Property IsVoidCrossReference As Boolean
    End Interface
End Namespace
