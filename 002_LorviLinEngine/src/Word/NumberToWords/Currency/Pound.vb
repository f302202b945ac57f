Imports System.ComponentModel
Imports LorviLin.Engine.Word.NumberToWords.Language

Namespace Word.NumberToWords.Currency
    ''' <summary>
    ''' Pound names for the chosen language. Only the main unit changes with the language.
    ''' </summary>
    Friend Class Pound
        Implements ICurrency

        ''' <summary>
        ''' This value is not checked when it is set. An unknown value throws only when MainUnit or
        ''' MainUnitPlural is read.
        ''' </summary>
        Private ReadOnly _chosenLanguage As LanguageChoice

        ''' <summary>
        ''' Initializes a new instance of class <see cref="LorviLin.Engine.Word.NumberToWords.Currency.Pound">Pound</see>.
        ''' </summary>
        ''' <param name="languageChoice">The chosen Language.</param>
        Friend Sub New(languageChoice As LanguageChoice)
            _chosenLanguage = languageChoice
        End Sub

        ''' <summary>
        ''' Gets the singular form of the main monetary unit.
        ''' </summary>
        ''' <exception cref="T:System.ComponentModel.InvalidEnumArgumentException">The chosen language is an invalid <see cref="LorviLin.Engine.Word.NumberToWords.Language.LanguageChoice">value</see>.</exception>
        Public ReadOnly Property MainUnit As String Implements ICurrency.MainUnit
            Get
                Select Case _chosenLanguage
                    Case LanguageChoice.English
                        Return "pound"
                    Case LanguageChoice.French
                        Return "livre"
                    Case Else
                        Throw New InvalidEnumArgumentException("_chosenLanguage")
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Gets the plural form of the main monetary unit.
        ''' </summary>
        ''' <exception cref="T:System.ComponentModel.InvalidEnumArgumentException">The chosen language is an invalid <see cref="LorviLin.Engine.Word.NumberToWords.Language.LanguageChoice">value</see>.</exception>
        Public ReadOnly Property MainUnitPlural As String Implements ICurrency.MainUnitPlural
            Get
                Select Case _chosenLanguage
                    Case LanguageChoice.English
                        Return "pounds"
                    Case LanguageChoice.French
                        Return "livres"
                    Case Else
                        Throw New InvalidEnumArgumentException("_chosenLanguage")
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Gets the singular form of the fractional unit.
        ''' </summary>
        Public ReadOnly Property FractionalUnit As String Implements ICurrency.FractionalUnit
            Get
                ' The fractional names are the same for every language, so reading them never
                ' throws.
                Return "penny"
            End Get
        End Property

        ''' <summary>
        ''' Gets the plural form of the fractional unit.
        ''' </summary>
        Public ReadOnly Property FractionalUnitPlural As String Implements ICurrency.FractionalUnitPlural
            Get
                Return "pence"
            End Get
        End Property
    End Class
End Namespace
