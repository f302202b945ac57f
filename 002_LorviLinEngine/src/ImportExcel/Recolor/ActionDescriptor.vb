' Builds a localized, multi-part description of a RecolorAction for display. The constructor picks
' French or English sentence templates once. GetDescription then formats a template with the
' element name, splits it at each square marker and interleaves the text pieces with color parts.
' Callers read the returned list by position: text, first color, middle text, second color. The
' list is shorter when the action has fewer colors.
Imports LorviLin.Common
Imports LorviLin.Common.Language

Namespace ImportExcel.Recolor
Public Class ActionDescriptor

    ''' <summary>
    ''' Marker character inside the templates. GetDescription splits on it, and GetColoredTextPart
    ''' reuses it as the visible swatch.
    ''' </summary>
    Friend Const Square As Char = "█"c
    Private Const Transparent As String = "'transparent'"

    Private Borders As String
    Private Fills As String
    Private Fonts As String
    Private White As String

    Private TwoColorSentence As String
    Private SourceColorSentence As String
    Private DestColorSentence As String
    Private NoColorSentence As String

    ''' <summary>
    ''' Any language other than French falls back to the English strings. Every template places its
    ''' square markers after the {0} placeholder, so splitting yields the text that comes before
    ''' each marker.
    ''' </summary>
    Private Sub InitializeStrings(Language As SupportedLanguages)
        Select Case Language
            Case SupportedLanguages.French
                Borders = "les bordures"
                Fills = "les fonds"
                Fonts = "les polices"
                White = "'blanc'"

                TwoColorSentence = "Convertir {0} de couleur " & Square & " en " & Square
                SourceColorSentence = "Ne rien faire pour {0} de couleur " & Square
                DestColorSentence = "Convertir {0} d'une autre couleur en " & Square
                NoColorSentence = "Ne rien faire pour {0} d'une autre couleur"
            Case Else
                Borders = "borders"
                Fills = "fills"
                Fonts = "fonts"
                White = "'white'"

                TwoColorSentence = "Convert {0} in " & Square & " to " & Square
                SourceColorSentence = "Do nothing for {0} in " & Square
                DestColorSentence = "Convert all remaining {0} to " & Square
                NoColorSentence = "Do nothing for all remaining {0}"
        End Select
    End Sub

    Public Sub New(culture As Globalization.CultureInfo)
        ' French is chosen only when the culture's string form exactly equals the French language
        ' string; any culture whose string form differs gets English.
        Dim lang = If(culture.ToString = SupportedLanguages.French.ToLanguageString, SupportedLanguages.French, SupportedLanguages.English)
        InitializeStrings(lang)
    End Sub

    Public Sub New(lang As SupportedLanguages)
        InitializeStrings(lang)
    End Sub

    ''' <summary>
    ''' Returns four parts when both colors are set, two when only one is set, and one when neither
    ''' is. The source-only and destination-only cases have the same shape: the opening text carries
    ''' that color, and the swatch part follows it.
    ''' </summary>
    Public Function GetDescription(action As RecolorAction) As List(Of TextPart)
        Dim ElementName = GetElementName(action.ElementType)

        If action.DestColor IsNot Nothing AndAlso action.SourceColor IsNot Nothing Then
            Dim SentenceWithPlaceHolders = String.Format(TwoColorSentence, ElementName)
            ' For "Convert borders in █ to █" the split gives "Convert borders in " and " to ".
            ' RemoveEmptyEntries drops the empty piece after the last marker, so exactly two
            ' entries remain.
            Dim Sentences = SentenceWithPlaceHolders.Split({Square}, StringSplitOptions.RemoveEmptyEntries)

            Return New List(Of TextPart)(
                           {New TextPart(Sentences(0)), ' "Convert borders in █ to █"
                            GetColoredTextPart(action.SourceColor),
                            New TextPart(Sentences(1)),
                            GetColoredTextPart(action.DestColor)})

        ElseIf action.SourceColor IsNot Nothing Then
            Dim SentenceWithPlaceHolders = String.Format(SourceColorSentence, ElementName)
            Dim Sentences = SentenceWithPlaceHolders.Split({Square}, StringSplitOptions.RemoveEmptyEntries)

            Return New List(Of TextPart)(
            {New TextPart(Sentences(0), action.SourceColor),
             GetColoredTextPart(action.SourceColor)})

        ElseIf action.DestColor IsNot Nothing Then
            Dim SentenceWithPlaceHolders = String.Format(DestColorSentence, ElementName)
            Dim Sentences = SentenceWithPlaceHolders.Split({Square}, StringSplitOptions.RemoveEmptyEntries)

            Return New List(Of TextPart)(
            {New TextPart(Sentences(0), action.DestColor),
             GetColoredTextPart(action.DestColor)})
        Else
            Dim Sentence = String.Format(NoColorSentence, ElementName)
            Return New List(Of TextPart)({New TextPart(Sentence)})
        End If
    End Function

    ''' <summary>
    ''' Transparency is checked before whiteness. A transparent color and pure white are each shown
    ''' as a quoted word with no color; any other color becomes a square painted in that color.
    ''' </summary>
    Private Function GetColoredTextPart(color As RGBColor) As TextPart
        If color.Transparent Then Return New TextPart(Transparent, Nothing)
        If IsWhite(color) Then Return New TextPart(White, Nothing)
        Return New TextPart(Square, color)
    End Function

    Private Function GetElementName(element As ElementType) As String
        Select Case element
            Case ElementType.Border
                Return Borders
            Case ElementType.Fill
                Return Fills
            Case ElementType.Font
                Return Fonts
            Case Else
                ' An ElementType value other than Border, Fill or Font stops the description with
                ' this exception.
                Throw New ComponentModel.InvalidEnumArgumentException("unknown element type")
        End Select
    End Function

    Private Function IsWhite(color As RGBColor) As Boolean
        Return color.R = 255 AndAlso color.G = 255 AndAlso color.B = 255
    End Function

    ''' <summary>
    ''' One piece of a description: its text and, when that text should be painted, the color to
    ''' use. Nothing means no specific color.
    ''' </summary>
    Public Class TextPart
        Public ReadOnly Text As String
        Public Color As RGBColor?

        Sub New(text As String, Optional color As RGBColor? = Nothing)
            Me.Text = text
            Me.Color = color
        End Sub
    End Class
End Class
End Namespace
