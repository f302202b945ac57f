Imports System.Drawing.Text
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Exceptions
Imports LorviLin.Engine.Tools.Extensions.PowerPoint

Namespace PowerPoint
    ''' <summary>
    ''' Switches text between the two theme fonts of the active presentation: text in the titles
    ''' (major) font takes the contents (minor) font, any other text takes the titles font.
    ''' </summary>
    Public Class FontSwitcher

        ''' <summary>
        ''' Throws a MessageException naming the theme fonts that this computer lacks.
        ''' </summary>
        Public Shared Sub ThrowIfFontsAreNotInstalled()
            Dim fonts = GetThemeFonts()
            Dim installedFonts As New HashSet(Of String)(New InstalledFontCollection().Families.Select(Function(family) family.Name), StringComparer.OrdinalIgnoreCase)
            Dim missingFonts = {fonts.titlesFontName, fonts.contentsFontName}.Where(Function(fontName) fontName Is Nothing OrElse Not installedFonts.Contains(fontName)).ToList()
            If missingFonts.Any() Then
                Throw New MessageException($"These fonts of the presentation's theme are not installed: {String.Join(", ", missingFonts)}")
            End If
        End Sub

        Public Shared Sub Switch(textRange As TextRange)
            Dim fonts = GetThemeFonts()
            textRange.Font.Name = If(textRange.Font.Name = fonts.titlesFontName, fonts.contentsFontName, fonts.titlesFontName)
        End Sub

        ''' <summary>
        ''' A shape without text is left as it is.
        ''' </summary>
        Public Shared Sub Switch(shape As Shape)
            If shape.HasTextFrame = MsoTriState.msoTrue Then Switch(shape.TextFrame.TextRange)
        End Sub

        Private Shared Function GetThemeFonts() As (titlesFontName As String, contentsFontName As String)
            Return Engine.PowerPoint.Application.ActivePresentation.SlideMaster.Design.GetMajorAndMinorFontNames()
        End Function
    End Class
End Namespace
