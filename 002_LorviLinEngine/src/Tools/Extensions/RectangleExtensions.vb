' Converts rectangles into WPF and GDI+ forms by copying X, Y, Width and Height into the target
' type's constructor.
Imports System.Runtime.CompilerServices
Imports LorviLin.Engine.Tools.WindowsAPI.NativeAPI

Namespace Tools.Extensions
Public Module RectangleExtensions

    <Extension()>
    Public Function ToRect(rectangle As System.Drawing.RectangleF) As System.Windows.Rect
        ' The single-precision values widen to the Double fields of System.Windows.Rect. That
        ' constructor throws if the width or height is negative.
        Dim windowsRect As System.Windows.Rect = New System.Windows.Rect(rectangle.X, rectangle.Y, rectangle.Width, rectangle.Height)
        Return windowsRect
    End Function

    <Extension()>
    Public function ToDrawingRect(rectangle as RECT2) As System.Drawing.Rectangle
        Dim drawingRect As System.Drawing.Rectangle = New System.Drawing.Rectangle(rectangle.X, rectangle.Y, rectangle.Width, rectangle.Height)
        Return drawingRect
    End function
End module
End Namespace
