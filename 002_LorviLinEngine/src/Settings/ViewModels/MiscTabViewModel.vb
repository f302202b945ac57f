' Backs the Misc settings tab: usage-statistics consent and its link, plus the translator key and
' the source and target languages. Statistics values pass straight through to IEffectiveSettings
' and translator values to UserSettings, with no local state beyond those two references. Most
' setters raise no change notification, so SwapSourceAndTargetLanguages announces both language
' properties itself after swapping them.
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Config
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.PowerPoint.Translator
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace Settings.ViewModels
    ''' <summary>
    ''' View model of the Misc tab of the settings menu
    ''' </summary>
    Public Class MiscTabViewModel
         Inherits NotifyPropertyChangedBase

        ' models
        Private ReadOnly _effectiveSettings As IEffectiveSettings
        Private ReadOnly _userSettings As UserSettings

        Public Property CanSendStatistics As Boolean
            Get
                ' Inverts the stored deactivation flag so the checkbox reads as consent; the
                ' setter writes the inverse back without notifying.
                Return Not _effectiveSettings.DeactivateUsageStats
            End Get
            Set(value As Boolean)
                _effectiveSettings.DeactivateUsageStats = Not value
            End Set
        End Property

        Public ReadOnly Property CanEditStatisticsSharingChoice As Boolean
            Get
                ' The choice is editable only while WebDeactivateUsageStats is False.
                Return Not _effectiveSettings.WebDeactivateUsageStats
            End Get
        End Property

        Public ReadOnly Property CanDisplayDeeplAuthenticationKey As Boolean
            Get
                ' Visibility depends only on this FeatureManager check, evaluated again on each
                ' read.
                Return FeatureManager.UserIsFromPyramidAndHasEnabledTranslator()
            End Get
        End Property

        Public ReadOnly Property StatisticsUrl As String
            Get
                ' Matches the string form of the UI culture against each supported language's
                ' string; any other culture falls back to the home address.
                Dim lorvilinUICulture = LangManager.LorviLinUICulture.ToString
                If lorvilinUICulture = SupportedLanguages.English.ToLanguageString Then
                    Return EndPoints.StatisticsUsageEnglishAddress
                ElseIf lorvilinUICulture = SupportedLanguages.French.ToLanguageString Then
                    Return EndPoints.StatisticsUsageFrenchAddress
                End If
                Return EndPoints.StatisticsUsageHomeAddress
            End Get
        End Property

        ''' <summary>
        ''' The command parameter is the URL, converted with CStr before it is started as a process.
        ''' </summary>
        Public ReadOnly Property OpenWebsiteCommand As ICommand = New ActionCommand(New Action(Of Object)(AddressOf OpenWebsite), True, "Settings misc open website")

        Public ReadOnly Property SwapSourceAndTargetLanguagesCommand As ICommand = New ActionCommand(Sub(parameter) SwapSourceAndTargetLanguages(), True, "Swap source and target languages")

        ''' <summary>
        ''' Deepl authentication Key that user defined
        ''' </summary>
        Public Property DeeplAuthenticationKey As String
            Get
                Return _userSettings.TranslatorKey
            End Get
            Set(value As String)
                ' Stored as given, with no validation or change notification.
                _userSettings.TranslatorKey = value
            End Set
        End Property

        Public Shared ReadOnly Property Languages As List(Of Languages)
            Get
                ' Builds a new list on every read, holding all enum values ordered by their
                ' converted message text rather than by enum value.
                Return [Enum].GetValues(GetType(Languages)).Cast(Of Languages).OrderBy(
                    Function(l) LanguagesConverter.ConvertToMessage(CType(l, Languages))).ToList()
            End Get
        End Property

        Public Property TranslatorSourceLanguage As Languages
            Get
                Return _userSettings.TranslatorSourceLanguage
            End Get
            Set(value As Languages)
                _userSettings.TranslatorSourceLanguage = value
            End Set
        End Property

        Public Property TranslatorTargetLanguage As Languages
            Get
                Return _userSettings.TranslatorTargetLanguage
            End Get
            Set(value As Languages)
                _userSettings.TranslatorTargetLanguage = value
            End Set
        End Property

        Private Shared Sub OpenWebsite(url As Object)
            Process.Start(CStr(url))
        End Sub

        Private Sub SwapSourceAndTargetLanguages()
            ' The source is held in a local first, since assigning the target to the source would
            ' otherwise lose it.
            Dim source As Languages = TranslatorSourceLanguage
            TranslatorSourceLanguage = TranslatorTargetLanguage
            TranslatorTargetLanguage = source
            ' Needed because these setters only write to UserSettings and raise nothing, so bound
            ' controls would otherwise keep showing the old values.
            NotifyPropertiesChanged(NameOf(TranslatorSourceLanguage), NameOf(TranslatorTargetLanguage))
        End Sub

        Public Sub New(effectiveSettings As IEffectiveSettings, userSettings As UserSettings)
            _effectiveSettings = effectiveSettings
            _userSettings = userSettings
        End Sub
    End Class
End Namespace
