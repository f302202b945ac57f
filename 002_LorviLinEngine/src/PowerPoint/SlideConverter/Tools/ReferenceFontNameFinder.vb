Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.SlideConverter.Models
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Extensions.PowerPoint

Namespace PowerPoint.SlideConverter.Tools
Public Class ReferenceFontNameFinder

#Region "Public Methods"

    Public Shared Function TryGetThemeDefaultFontNameFrom(design As MsPowerPoint.Design) As String

        Return design.GetMajorAndMinorFontNames().Item2

    End Function

    ''' <summary>
    ''' Retrieves the fist layout placeholder first char font.
    ''' If no font can be found, iterates on each layout from the first to the last layout.
    ''' </summary>
    ''' <param name="pres">Current presentation</param>
    ''' <returns>A string containing the font name.</returns>
    Public Shared Function GetFromFirstPlaceholderIn(pres As Presentation) As String
        Dim fontName As String
        Dim design = pres.Designs(1)

        fontName = TryGetFirstPlaceholderFontNameFrom(design)
        If Not String.IsNullOrEmpty(fontName) Then
            Return fontName
        End If

        For Each customLayout In pres.LayoutsList(False)

            Dim master = customLayout.Shapes
            fontName = TryGetFirstPlaceholderFontNameFrom(master)
            If (Not String.IsNullOrEmpty(fontName)) Then
                Return fontName
            End If

        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Retrieves the fist layout placeholder first char font.
    ''' If no font can be found, iterates the slide master.
    ''' </summary>
    ''' <param name="slide">current converted slide</param>
    ''' <returns>A string containing the font name.</returns>
    Public Shared Function GetFromFirstPlaceholderIn(slide As Slide) As String
        Dim fontName As String
        Dim layout As CustomLayout = slide.CustomLayout

        fontName = TryGetFirstPlaceholderFontNameFrom(layout.Shapes)
        If fontName IsNot Nothing Then
            Return fontName
        End If

        Log.Info("Couldn't retrieve the layout's first placeholder's first char font, trying to retrieve the font from the main layout...")
        fontName = TryGetFirstPlaceholderFontNameFrom(slide.Design)
        If fontName IsNot Nothing Then
            Return fontName
        End If

        Log.Error("Couldn't retrieve the slide master's first placeholder's first char font.")
        Return Nothing

    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Returns the first char font name from the first shape (searching for placeholder).
    ''' The purpose of this method is to find the correct font name depending on context (fr-FR, en-US, ar-JO etc.)
    ''' </summary>
    ''' <param name="design"></param>
    ''' <returns>The first char font name of the first shape of the slide</returns>
    Private Shared Function TryGetFirstPlaceholderFontNameFrom(design As MsPowerPoint.Design) As String
        Return TryGetFirstPlaceholderFontNameFrom(design.SlideMaster.Shapes)
    End Function

    Private Shared Function TryGetFirstPlaceholderFontNameFrom(shapes As MsPowerPoint.Shapes) As String
        Try
            ' With more than one placeholder, the element at index 1 is used instead of the first.
            Dim firstShape As MsPowerPoint.Shape = shapes.PlaceholderList().FirstOrDefault()
            If shapes.PlaceholderList().Count > 1 Then
                firstShape = shapes.PlaceholderList()(1)
            End If
            If firstShape Is Nothing Then
                Return Nothing
            End If
            ' Only the first character's font is read, so mixed-font text yields that character's
            ' font.
            Return firstShape.TextFrame.TextRange.Characters(0, 1).Font.Name
        Catch ex As Exception
            ' Any exception becomes Nothing, so callers move on to their next fallback.
            Log.Error("Couldn't retrieve the theme's default font name from shapes.", ex)
            Return Nothing
        End Try
    End Function

#End Region
End Class
End Namespace
