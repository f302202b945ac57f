' Finds fonts that appear in a presentation after a baseline point and swaps them for a reference
' font. The constructor records the current font names, and ReplaceAddedFonts later reads them
' again and replaces each name missing from that record with the font from
' ReferenceFontNameFinder. Because of this, the wrapper must be built before the step that may add
' fonts.
Imports Microsoft.Office.Interop
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.SlideConverter.Tools
Public Class PresentationFontsWrapper

    ''' <summary>
    ''' Baseline of font names, set in the constructor and never changed afterwards.
    ''' </summary>
    Private ReadOnly _originalFonts As New List(Of String)
    Private ReadOnly _presentation As MsPowerPoint.Presentation

#Region "CTOR"

    Sub New(pres As MsPowerPoint.Presentation)
        _presentation = pres
        _originalFonts = GetFontsNames()
    End Sub

#End Region


    ''' <summary>
    ''' Retrieve theme fonts names (without "+Heading" or "+Body")
    ''' </summary>
    ''' <returns>List of theme fonts names</returns>

#Region "List of fonts"

    Private Function GetFontsNames() As List(Of String)
        Dim fontsNames As New List(Of String)

        Dim fonts As MsPowerPoint.Fonts = GetFontsSafely()

        Dim rpcOriginalFonts As RpcRetryWrapper = New RpcRetryWrapper()

        ' Count and each item are read through RpcRetryWrapper.RetryFunction, and the Fonts
        ' collection is indexed from 1, hence 1 To count.
        Dim fontCountInPres As Integer = rpcOriginalFonts.RetryFunction(Of Integer)(Function() fonts.Count, True)

        For counter As Integer = 1 To fontCountInPres
            Dim safeFontCount As Integer = counter 'solves a weird bug in the loop
            Dim font As MsPowerPoint.Font = rpcOriginalFonts.RetryFunction(Of MsPowerPoint.Font)(Function() fonts(safeFontCount), True)
            Dim foundFontName As String = font.Name
            fontsNames.Add(foundFontName)
        Next
        Return fontsNames
    End Function

    Private Function GetFontsSafely() As MsPowerPoint.Fonts
        Dim slides As MsPowerPoint.Slides = _presentation.Slides
        Dim tempSlide As MsPowerPoint.Slide = Nothing
        ' With no slides, a temporary slide on the first layout is added while Fonts is read and
        ' is deleted right after, so the slide count is left as it was.
        If slides.Count = 0 Then
            tempSlide = slides.AddSlide(1, _presentation.LayoutsList(False)(0))
        End If

        Dim fonts As MsPowerPoint.Fonts = _presentation.Fonts

        If tempSlide IsNot Nothing Then tempSlide.Delete()
        Return fonts
    End Function
#End Region

#Region "replace fonts"
    ''' <summary>
    ''' Check if fonts were added to the pesentation. If so replace them by the default font
    ''' </summary>
    Friend Sub ReplaceAddedFonts()
        Dim newFontNames = GetFontsNames()
        ' Except keeps names in the new list that are not in the baseline, without duplicates:
        ' baseline {Arial, Calibri} and new {Arial, Calibri, Verdana} give {Verdana}.
        Dim addedFonts = newFontNames.Except(_originalFonts).ToList()

        Dim defaultFontName = ReferenceFontNameFinder.GetFromFirstPlaceholderIn(_presentation)
        ' Without a reference font, no font is replaced.
        If defaultFontName Is Nothing Then
            Return
        End If

        Dim fontsCollection As MsPowerPoint.Fonts = _presentation.Fonts

        For Each fontName As String In addedFonts
            ' A failed Replace is logged and the loop continues with the next font.
            Try
                fontsCollection.Replace(fontName, defaultFontName)
            Catch ex As Exception
                Log.[Error]($"PresentationFontsWrapper: {fontName} could not be replaced by {defaultFontName} (2016 insider)", ex)
            End Try

        Next

    End Sub
#End Region

End Class
End Namespace
