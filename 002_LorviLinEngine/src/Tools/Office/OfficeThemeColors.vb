Imports LorviLin.Common.Style.Colors

Namespace Tools.Office
    ''' <summary>
    ''' The tints and shades Office offers under each theme colour: five variations, lighter ones
    ''' first, chosen from the colour's luminance as the Office colour picker does.
    ''' </summary>
    Public NotInheritable Class OfficeThemeColors

        Private Shared ReadOnly NearBlackBrightness As Single() = {0.5F, 0.35F, 0.25F, 0.15F, 0.05F}
        Private Shared ReadOnly NearWhiteBrightness As Single() = {-0.05F, -0.15F, -0.25F, -0.35F, -0.5F}
        Private Shared ReadOnly RegularBrightness As Single() = {0.8F, 0.6F, 0.4F, -0.25F, -0.5F}

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The brightness of variation 1 to 5: a black colour only gets lighter, a white one only
        ''' darker, any other colour three tints and two shades.
        ''' </summary>
        Public Shared Function SelectBrightness(color As ColorHSL, index As Integer) As Single
            If index < 1 OrElse index > 5 Then Throw New ArgumentOutOfRangeException(NameOf(index))
            If color.L < 0.2 Then Return NearBlackBrightness(index - 1)
            If color.L > 0.8 Then Return NearWhiteBrightness(index - 1)
            Return RegularBrightness(index - 1)
        End Function

        ''' <summary>
        ''' A positive brightness moves the luminance toward white by that share, a negative one
        ''' toward black.
        ''' </summary>
        Public Shared Function ApplyBrightness(color As ColorHSL, brightness As Single) As ColorHSL
            Dim luminance As Double = If(brightness >= 0, color.L + (1 - color.L) * brightness, color.L * (1 + brightness))
            Return New ColorHSL(color.H, color.S, luminance)
        End Function
    End Class
End Namespace
