' Assembles the effective settings from several sources: built-in global defaults, legacy user and
' client settings, and three JSON files. The defaults file comes from the install folder. The
' account web settings and user overrides come from the user folder. Any failure is logged as
' fatal and yields Nothing, so callers must handle a missing result.
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Config
Imports System.IO
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.Config.AccountSettings.Settings

Namespace Config.AccountSettings.EffectiveSettings
    Public Class EffectiveSettingsFactory
        Public Const AccountWebSettingsFileName = "AccountWebSettings.json"
        Public Const UserOverriddenSettingsFileName = "UserOverriddenSettings.json"
        Public Const AccountDefaultSettingsFileName = "DefaultAccountSettings.json"

        Public Shared Function TryBuild() As IEffectiveSettings
            Try
                Log.Info("Building Effective settings")
                ' FileInfo only records each path. Whether a file exists is left to
                ' PersistableSettings.From.
                Dim installSettingsFile = New FileInfo(GetAccountDefaultSettingsPath())
                Dim accountSettingsFile = New FileInfo(GetAccountWebSettingsPath())
                Dim userSettingsFile = New FileInfo(GetUserOverriddenSettingsPath())

                ' The sources are passed in a fixed order: global defaults, legacy, install
                ' defaults, account, user overrides.
                Return New EffectiveSettings(New GlobalDefaultSettings(), New LegacySettings(New LegacyUserSettings(), New ClientSettings.LegacyClientSettings()), PersistableSettings.From(installSettingsFile), PersistableSettings.From(accountSettingsFile), PersistableSettings.From(userSettingsFile))
            Catch ex As Exception
                Log.Fatal("Unexpected failure", ex)
                ' Returning Nothing instead of rethrowing lets callers carry on without settings.
                Return Nothing
            End Try
        End Function

        Public Shared Function GetAccountWebSettingsPath() As String
            Return Path.Combine(FileSystem.LorviLinUserFolder.FullName, AccountWebSettingsFileName)
        End Function

        Public Shared Function GetAccountDefaultSettingsPath() As String
            Return Path.Combine(FileSystem.InstallFolder, AccountDefaultSettingsFileName)
        End Function

        Public Shared Function GetUserOverriddenSettingsPath() As String
            Return Path.Combine(FileSystem.LorviLinUserFolder.FullName, UserOverriddenSettingsFileName)
        End Function
    End Class

End Namespace
