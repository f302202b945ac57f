' Pulls account settings from the web and hands them to the effective-settings store. UpdateAsync
' first checks whether the feature is switched off. It then fetches through a fresh
' AccountWebSettingsClient and saves the result only when the fetch succeeded.
Imports System.Threading.Tasks
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.Config.ClientSettings

Namespace Config.AccountSettings
    Friend Class AccountWebSettingsService
        Private ReadOnly _effectiveSettings As IEffectiveSettings

        Public Sub New(effectiveSettings As IEffectiveSettings)
            _effectiveSettings = effectiveSettings
        End Sub


        Private Shared Function IsAccountSettingsServiceDisabled() As Boolean
            ' Either condition alone disables the update: the licensing option that deactivates
            ' centralized repository management, or the user setting that turns off downloading.
            Return OptionSystem.IsOptionActive(LicensingOptions.DeactivateCentralizedRepoManagement) OrElse Not Config.LocalSettings.UserSettings.Instance.DownloadAccountSettings
        End Function

        Public Async Function UpdateAsync() As Task
            If IsAccountSettingsServiceDisabled() Then
                Log.Info("Update feature is not activated, exiting.")
                Return
            End If

            Log.Info("Starting update")

            Dim accountSettings = Await GetAccountSettingsAsync()

            ' Nothing means the client has already logged a failure, so the save is skipped.
            If accountSettings Is Nothing Then Return

            Log.Info("Saving new values")
            _effectiveSettings.SaveAccountWebSettings(accountSettings)

            Log.Info("End")
        End Function

        Private Shared Async Function GetAccountSettingsAsync() As Task(Of Settings.PersistableSettings)
            ' The client code and mail address are read again on each update. The client code is
            ' read through ClientSettingsHelper, so the first call here loads the install-folder
            ' settings file.
            Dim webClient = New AccountWebSettingsClient(ClientSettingsHelper.GetClientCode, LicensingSystem.GetUserMail().Address)

            Dim accountSettings = Await webClient.TryGetSettingsAsync()
            Return accountSettings
        End Function
    End Class
End Namespace
