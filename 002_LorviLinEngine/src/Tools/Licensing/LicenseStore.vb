' Caches the registry license in a shared Lazy that reloads when forced or after an hour. Saving
' writes through LicenseInRegistry, closes the UserInfo instance and resets the cache, so the next
' read loads the new license. If the license code changed, the pending deactivation is cleared.
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging

Namespace Tools.Licensing
Public Class LicenseStore
    Implements ILicenseStore

    Private Shared _lastLoadTime As DateTime?

    ''' <summary>
    ''' 1000 * 60 * 60 = 3,600,000 ms, which is one hour.
    ''' </summary>
    Private Const LoadDelayMs = 1000 * 60 * 60

    Private Shared _lazyInstance As Lazy(Of CryptoLicenseWrapper)

    Shared Sub New()
        ResetLazyInstance()
    End Sub

    Private Shared Sub ResetLazyInstance()
        _lazyInstance = New Lazy(Of CryptoLicenseWrapper)(AddressOf TryLoadLicense)
    End Sub

    Public Sub SaveLicense(newLicense As CryptoLicenseWrapper) Implements ILicenseStore.SaveLicense
        Log.Info($"Entered {NameOf(LicenseStore)}.{NameOf(SaveLicense)}")
        ' A forced load reads the license that is about to be replaced, before the new one is
        ' written.
        Dim oldLicense As CryptoLicenseWrapper = GetStoredLicenceOrNothing(True)

        LicenseInRegistry.Save(newLicense)
        UserInfo.CloseInstance()

        ResetLazyInstance()

        ' If the activated LicenseCode is different or not retrievable from registry after activation, there is an issue somewhere
        ' We want to clear the pending deactivation so the license may be activated on the next start
        If oldLicense Is Nothing OrElse oldLicense.LicenseCode Is Nothing OrElse oldLicense.LicenseCode <> newLicense.LicenseCode.Replace("-", "") Then
            Log.Info("The new license is different from the old one. Clear the eventual pending deactivation.")
            Config.LocalSettings.SystemState.Instance.UserCheckState.ResetDeactivation()
        End If

        Log.Info($"Finished {NameOf(LicenseStore)}.{NameOf(SaveLicense)}")
    End Sub

    Public Shared Function GetStoredLicenceOrNothing(Optional forceLoadFromRegistry As Boolean = False) As CryptoLicenseWrapper
        ' _lastLoadTime is set only when the loader runs, so nothing expires before the first
        ' load. For example, a load at 10:00 makes a call at 11:00:01 reload.
        Dim reload As Boolean = forceLoadFromRegistry OrElse (_lastLoadTime.HasValue AndAlso Date.Now > _lastLoadTime.Value.AddMilliseconds(LoadDelayMs))

        If reload Then
            ResetLazyInstance()
        End If

        Return _lazyInstance.Value
    End Function

    Private Shared Function TryLoadLicense() As CryptoLicenseWrapper
        _lastLoadTime = Date.Now
        Try
            Return LicenseInRegistry.Load()
        Catch
            Return Nothing
        End Try
    End Function
End Class
End Namespace
