' Replaces colors in PowerPoint fill, outline, font and underline formats by looking up each
' format's current RGB value in a map of replacers given at construction. A fill has its fore and
' back colors looked up separately, and each replacer found is applied to the whole fill format.
' Outline, font and underline share one path that applies the replacer to the color format object
' itself. Colors that are not keys in the map are left unchanged.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.ColorReplacement
Imports LorviLin.Engine.Tools.Office

Namespace PowerPoint.ZalderenSpecifics
Friend Class ZalderenColorReplacementAction
    Implements IColorReplacementAction

    Private ReadOnly _rgbColorReplacersMap As Dictionary(Of Integer, FormatColorReplacer)

    Public Sub New(rgbColorReplacersMap As Dictionary(Of Integer, FormatColorReplacer))
        _rgbColorReplacersMap = rgbColorReplacersMap
    End Sub

    Public Sub ReplaceInFill(fillFormat As FillFormat) Implements IColorReplacementAction.ReplaceInFill
        ' Both replacers are looked up before either is applied, so the back-color lookup sees the
        ' original back color even if the fore-color replacer changes the fill first.
        Dim foreColorReplacer As IOfficeColorReplacer = GetReplacer(fillFormat.ForeColor)
        Dim backColorReplacer As IOfficeColorReplacer = GetReplacer(fillFormat.BackColor)

        If foreColorReplacer IsNot Nothing Then foreColorReplacer.ApplyInForeColorAndBackColorProperties(fillFormat)
        If backColorReplacer IsNot Nothing Then backColorReplacer.ApplyInForeColorAndBackColorProperties(fillFormat)
    End Sub

    Public Sub ReplaceInOutline(line As LineFormat) Implements IColorReplacementAction.ReplaceInOutline
        ReplaceInColorFormat(line.ForeColor)
    End Sub

    Public Sub ReplaceInFont(font As Font) Implements IColorReplacementAction.ReplaceInFont
        ReplaceInColorFormat(font.Color)
    End Sub

    Public Sub ReplaceInUnderline(format As Microsoft.Office.Core.ColorFormat) Implements IColorReplacementAction.ReplaceInUnderline
        ReplaceInColorFormat(format)
    End Sub

    ''' <summary>
    ''' Takes Object so that both the interop and the Office core color formats can pass through the
    ''' same late-bound path.
    ''' </summary>
    Private Sub ReplaceInColorFormat(colorFormat As Object)
        Dim replacer As IOfficeColorReplacer = GetReplacer(colorFormat)
        If replacer Is Nothing Then Return

        replacer.ApplyInObjectWithRgbProperty(colorFormat)
    End Sub

    Private Function GetReplacer(colorFormat As Object) As IOfficeColorReplacer
        ' Late-bound read of RGB, so any object with an RGB member works; an object without one
        ' fails at run time.
        Dim colorValue As Integer = CInt(colorFormat.RGB)
        ' Nothing here means the color has no replacement, and every caller skips the change.
        If Not _rgbColorReplacersMap.ContainsKey(colorValue) Then Return Nothing

        Return _rgbColorReplacersMap(colorValue)
    End Function
End Class
End Namespace
