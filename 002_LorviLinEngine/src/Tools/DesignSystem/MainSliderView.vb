Imports System.Windows.Controls

Namespace Tools.DesignSystem
    ''' <summary>The design system's slider, as its demo shows it.</summary>
    Public Class MainSliderView
        Inherits Slider
    End Class
End Namespace
