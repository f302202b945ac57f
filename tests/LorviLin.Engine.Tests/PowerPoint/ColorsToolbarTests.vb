Imports System.Drawing
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers
Imports Xunit

Namespace PowerPoint
    ''' <summary>
    ''' The tints and shades the colour pickers offer under a theme colour, as Office's palette
    ''' does: a dark colour only gets lighter, a light one only darker, any other colour three
    ''' tints then two shades.
    ''' </summary>
    Public Class ColorsToolbarTests
        Private Shared Function Luminance(color As Color) As Single
            Return color.GetBrightness()
        End Function

        <Fact>
        Public Sub ThemeColourVariationsGoLighterForDarkColoursDarkerForLightOnesAndBothOtherwise()
            Dim black = ColorVariator.GetVariationsOf(Color.Black).ToList()
            Assert.Equal(5, black.Count)
            Assert.Equal({0.5F, 0.35F, 0.25F, 0.15F, 0.05F}, black.Select(Function(c) CSng(Math.Round(Luminance(c), 2))).ToArray())

            Dim white = ColorVariator.GetVariationsOf(Color.White).ToList()
            Assert.All(white, Sub(c) Assert.True(Luminance(c) < 1))
            Assert.Equal(0.95F, CSng(Math.Round(Luminance(white(0)), 2)))

            Dim blue = Color.FromArgb(68, 114, 196)
            Dim baseLuminance = Luminance(blue)
            Dim variations = ColorVariator.GetVariationsOf(blue).ToList()
            Assert.All(variations.Take(3), Sub(c) Assert.True(Luminance(c) > baseLuminance))
            Assert.All(variations.Skip(3), Sub(c) Assert.True(Luminance(c) < baseLuminance))
            ' 80 % lighter: the luminance goes 80 % of the way to white.
            Assert.Equal(baseLuminance + (1 - baseLuminance) * 0.8, Luminance(variations(0)), 2)
        End Sub
    End Class
End Namespace
