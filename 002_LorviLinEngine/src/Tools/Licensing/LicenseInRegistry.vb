' Reads, writes and deletes the license in the registry, choosing between a per-user location and
' a machine-wide one. Load prefers a valid current-user license, falls back to any machine-wide
' license, and otherwise returns the current-user result. Save first sets the storage path from
' the license's AllUserLicense option, then saves. Each path is the settings key with "@License"
' appended and its hive name shortened.
Imports LorviLin.Common.Config
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging

Namespace Tools.Licensing
Public Class LicenseInRegistry
    Private Const LicenceRegKey As String = "License"
    Private Const CouldNotWriteToRegistry As String = "Could Not write to registry"

    Public Shared Function GetCurrentUserStorageKeyPath() As String
        Return StorageKeyPath(StorageLocation.CurrentUser)
    End Function

    Private Shared Function GetAllUserStorageKeyPath() As String
        Return StorageKeyPath(StorageLocation.AllUser)
    End Function


    Public Shared Sub Save(appLicense As CryptoLicenseWrapper)
        SetStoragePath(appLicense)
        Log.Info("Saving license")
        appLicense.Save()
        Log.Info("License saved")
    End Sub

    Private Shared ReadOnly Property StorageKeyPath(ByVal location As StorageLocation) As String
        Get
            Dim _PathRegistryUslide As String = RegistryLocations.SettingsStorageKeyPath(location = StorageLocation.AllUser)

            ' For example, "HKEY_LOCAL_MACHINE\Soft\App" becomes "HKLM\Soft\App@License" once the
            ' replacements below run.
            _PathRegistryUslide = _PathRegistryUslide + "@" + LicenceRegKey


            _PathRegistryUslide = _PathRegistryUslide.Replace("HKEY_CURRENT_USER", "HKCU")
            _PathRegistryUslide = _PathRegistryUslide.Replace("HKEY_LOCAL_MACHINE", "HKLM")

            Return _PathRegistryUslide
        End Get
    End Property

    Private Shared Sub SetStoragePath(appLicense As CryptoLicenseWrapper)
        If appLicense.IsOptionActive(LicensingOptions.AllUserLicense) Then
            appLicense.RegistryStoragePath = GetAllUserStorageKeyPath()
            Log.Info("Test if process has write permission in local machine hive ")
            Try
                ' Deleting the existing value serves as a write-permission test on the machine
                ' hive. A failure becomes a user-facing ErrorMessageException, so Save never
                ' reaches appLicense.Save.
                RegistryLocations.DeleteLicenseValue(True, LicenceRegKey)
            Catch ex As Exception
                Log.Error(CouldNotWriteToRegistry, ex)
                Throw New ErrorMessageException(Messages.Instance.Licensing.CannotWriteToLocalMachineRegistry, ex)
            End Try
            Log.Info("License storage path set to local machine " & appLicense.RegistryStoragePath)
        Else
            ' In this branch RegistryStoragePath is left as the license already had it.
            Log.Info("License storage path set to active user registry " & appLicense.RegistryStoragePath)
        End If
    End Sub

    Public Shared Function Load() As CryptoLicenseWrapper
        Log.Info("Retrieving license from active user registry")
        Dim licenceFromCurrentUserHive = CryptoLicenseWrapper.GetLicence(GetCurrentUserStorageKeyPath())

        ' current user license found and valid, we are done
        If licenceFromCurrentUserHive?.Status = LogicNP.CryptoLicensing.LicenseStatus.Valid Then
            Return licenceFromCurrentUserHive
        End If

        ' current user license not found or not valid, we try all user license 
        Log.Info("Retrieving license from local machine registry")
        Dim licenceFromAllUsersHive = CryptoLicenseWrapper.GetLicence(GetAllUserStorageKeyPath())

        ' A machine-wide license is returned whenever it exists, whether or not it is valid.
        If licenceFromAllUsersHive IsNot Nothing Then
            Return licenceFromAllUsersHive
        End If

        ' no alluser license found, we return the current user license (may be Nothing or not valid)
        Return licenceFromCurrentUserHive
    End Function

    Public Shared Sub Clear()
        Try
            ' The hive is chosen from the currently loaded license through OptionSystem. Errors
            ' are logged and swallowed.
            Dim fromAllUsersHive As Boolean = OptionSystem.IsOptionActive(LicensingOptions.AllUserLicense)
            RegistryLocations.DeleteLicenseValue(fromAllUsersHive, LicenceRegKey)
        Catch ex As Exception
            Log.Error(CouldNotWriteToRegistry, ex)
        End Try
    End Sub

    Private Enum StorageLocation
        CurrentUser
        AllUser
    End Enum
End Class
End Namespace
