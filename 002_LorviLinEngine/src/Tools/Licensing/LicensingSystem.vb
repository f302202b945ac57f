' Activates, deactivates and checks the add-in license. Activation wraps the code with
' CryptoLicenseWrapper.FromString and rejects a bad signature. It optionally rejects a non-Valid
' status, saves through the injected store, then re-reads the stored license to choose which
' shared event to raise. Reads go through the shared LicenseStore, optionally forcing a registry
' reload, while writes go through the instance store.
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Licensing.Models

Namespace Tools.Licensing
    Public Class LicensingSystem
        Implements ILicensingSystem

        Private ReadOnly _licenseStore As ILicenseStore

        ''' <summary>
        ''' True only when a license exists and the wrapper's Status, which can be relaxed for debug
        ''' and grace periods, is exactly Valid.
        ''' </summary>
        Public ReadOnly Property [HasValidLicense](Optional forceLoadFromRegistry As Boolean = False) As Boolean
            Get
                Dim license = Me.GetLicense(forceLoadFromRegistry)
                Return license IsNot Nothing AndAlso license.Status = LogicNP.CryptoLicensing.LicenseStatus.Valid
            End Get
        End Property

        ''' <summary>
        ''' Default property, so an instance can be indexed as system(force);
        ''' HasLicenseAndIsActivated relies on this.
        ''' </summary>
        Default Public ReadOnly Property IsActivatedWithValidLicense(forceLoadFromRegistry As Boolean) As Boolean Implements ILicensingSystem.IsActivatedWithValidLicense
            Get
                Return HasValidLicense(forceLoadFromRegistry)
            End Get
        End Property

        Public Sub New(licenseStore As ILicenseStore)
            If licenseStore Is Nothing Then
                Throw New ArgumentNullException("licenseStore")
            End If
            Me._licenseStore = licenseStore
        End Sub

        Public Function ActivateLorviLin(licenseCode As String, Optional saveOnlyIfValid As Boolean = False) As Boolean Implements ILicensingSystem.ActivateLorviLin
            Dim license As CryptoLicenseWrapper = CryptoLicenseWrapper.FromString(licenseCode)
            If Not license.ValidateSignature() Then
                Log.[Error]("License code format is incorrect (signature is invalid) : " & licenseCode)
                Return False
            End If

            ' The status is logged in hex. Without saveOnlyIfValid, a correctly signed code with a
            ' non-Valid status is still saved, replacing the stored one.
            If saveOnlyIfValid AndAlso license.Status <> LogicNP.CryptoLicensing.LicenseStatus.Valid Then
                Log.[Error]("License code format is correct (signature is valid) but its status is not valid (error code : " & license.Status.ToString("X") & ") : " & licenseCode)
                Return False
            End If

            Me._licenseStore.SaveLicense(license)

            ' Re-reads through the shared store instead of reusing the local wrapper, so the
            ' result reflects what the store returns. No forced registry reload is requested.
            If HasValidLicense() Then
                RaiseEvent ValidLicenseDetected()
                Return True
            End If

            Log.[Error]("Invalid license code detected (no license code, or license code with status different from Valid)")
            RaiseEvent InvalidLicenseDetected()
            Return False
        End Function

        Public Sub DeactivateLorviLin() Implements ILicensingSystem.DeactivateLorviLin
            ' Deactivation saves a wrapper built from an empty code, overwriting whatever license
            ' was stored.
            Dim license As CryptoLicenseWrapper = CryptoLicenseWrapper.FromString("")
            _licenseStore.SaveLicense(license)
        End Sub

        Public Shared Function HasLicenseAndIsActivated(Optional forceLoadFromRegistry As Boolean = False) As Boolean
            Return LicensingModule.GetLicensingSystem()(forceLoadFromRegistry)
        End Function

        Public Shared Function GetLicense(Optional forceLoadFromRegistry As Boolean = False) As CryptoLicenseWrapper
            Return LicenseStore.GetStoredLicenceOrNothing(forceLoadFromRegistry)
        End Function

        Public Shared Event ValidLicenseDetected()
        Public Shared Event InvalidLicenseDetected()

        ''' <summary>
        ''' Checks if the license is present and valid
        ''' </summary>
        ''' <returns>Returns true if the user can continue using the addin, false if it should be closed</returns>
        Public Shared Function CheckLicense() As Boolean
            Dim licence = GetLicense()
            If licence Is Nothing Then
                RaiseEvent InvalidLicenseDetected()
                Return False
            End If

            ' Any nonzero status shows a critical, foreground message box with that status's
            ' user-friendly text and raises InvalidLicenseDetected. This reads the wrapper's
            ' overridden Status.
            If licence.Status <> 0 Then
                UserDialog.ShowMsgBox(licence.Status.UserFriendlyMessage(), MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Licensing.TitleDeactivated)
                RaiseEvent InvalidLicenseDetected()
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Visual Basic allows RaiseEvent only inside the declaring class, so this lets outside
        ''' code trigger the shared event.
        ''' </summary>
        Public Shared Sub RaiseEvent_InvalidLicenseDetected()
            RaiseEvent InvalidLicenseDetected()
        End Sub

        Public Shared Function GetUserMail() As UserMail
            Dim lic = GetLicense()
            ' The null-conditional access covers both a missing license and missing user data.
            ' Either case gives a UserMail holding Nothing with Unknown origin.
            If lic?.[UserData] IsNot Nothing Then
                Return New UserMail(lic.[UserData], EmailOrigin.FromLicense)
            End If
            Return New UserMail(Nothing, EmailOrigin.Unknown)
        End Function
    End Class
End Namespace
