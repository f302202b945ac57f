' Groups the four color lists taken from a presentation: font, fill, outline and custom colors.
' The properties are read-only, but they hand out the stored lists themselves, so anyone holding
' one can still change its contents.
Imports System.Drawing

Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.ColorProviders
    Public Class PresentationColors
        ''' <summary>
        ''' The arguments are neither checked nor copied, and a Nothing list is stored as given.
        ''' </summary>
        Public Sub New(fontColors As List(Of Color), fillColors As List(Of Color), outlineColors As List(Of Color), customColors As List(Of Color))
            _FontColors = fontColors
            _FillColors = fillColors
            _OutlineColors = outlineColors
            _CustomColors = customColors
        End Sub

        Public ReadOnly Property FontColors As List(Of Color)

        Public ReadOnly Property FillColors As List(Of Color)

        Public ReadOnly Property OutlineColors As List(Of Color)

        Public ReadOnly Property CustomColors As List(Of Color)
    End Class
End Namespace
