' Code-behind for a preview outline rectangle whose stroke color, thickness, dash pattern and glow
' layer are fixed at construction.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Effects

Namespace PowerpointToolbox.SlideCheck.UI.Previews
    <System.Reflection.Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
    Public Class GlowingRectangle

        Public Sub New(ByVal color As Brush, ByVal glow As Boolean, ByVal dotted As Boolean, ByVal thickness As Double)
            InitializeComponent()
            Me.StaticRectangle.StrokeThickness = thickness
            Me.StaticRectangle.Stroke = color

            ' With dotted, dashes are 4 and gaps 2 stroke thicknesses long; an empty collection
            ' draws a solid line.
            Me.StaticRectangle.StrokeDashArray = If(dotted, New DoubleCollection() From {4, 2}, New DoubleCollection())


            Me.GlowingRectangle.Visibility = If(glow, Visibility.Visible, Visibility.Collapsed)
        End Sub
    End Class

End Namespace
