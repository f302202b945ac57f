' Adds Save to ISettings for settings objects that persist themselves.
Imports LorviLin.Common.Attributes

Namespace Config.AccountSettings.Settings
    Public Interface IPersistableSettings
        Inherits ISettings

        Sub Save()
    End Interface
End Namespace
