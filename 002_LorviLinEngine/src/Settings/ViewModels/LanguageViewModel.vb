Imports System.Globalization
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf

Namespace Settings.ViewModels
    ''' <summary>
    ''' The language of the add-in's screens. A new choice is saved at once and shows from the
    ''' next start, as LangManager reads the culture once.
    ''' </summary>
    Public Class LanguageViewModel
        Inherits NotifyPropertyChangedBase

        Public ReadOnly Property Languages As List(Of SupportedLanguages) = [Enum].GetValues(GetType(SupportedLanguages)).Cast(Of SupportedLanguages).ToList()

        Private _selectedLanguage As SupportedLanguages = If(LangManager.IsInFrench, SupportedLanguages.French, SupportedLanguages.English)

        Public Property SelectedLanguage As SupportedLanguages
            Get
                Return _selectedLanguage
            End Get
            Set(value As SupportedLanguages)
                If value = _selectedLanguage Then Return
                _selectedLanguage = value
                LangManager.LorviLinUICulture = New CultureInfo(value.ToLanguageString())
                NotifyPropertiesChanged(NameOf(SelectedLanguage), NameOf(RestartNeeded))
            End Set
        End Property

        ''' <summary>
        ''' True once the chosen language differs from the one the screens show.
        ''' </summary>
        Public ReadOnly Property RestartNeeded As Boolean
            Get
                Return LangManager.LorviLinUICulture.Name <> _selectedLanguage.ToLanguageString()
            End Get
        End Property
    End Class
End Namespace
