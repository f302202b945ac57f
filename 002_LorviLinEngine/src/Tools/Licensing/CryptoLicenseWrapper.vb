' Extends the CryptoLicensing license class with registry storage, option checks and a relaxed
' status. Instances are built only through the shared factories, which point the license at a
' registry key: GetLicence loads it and returns Nothing on failure, and FromString wraps a pasted
' code without loading. Status reports Valid in debug for base status 524288, or when the base
' status is 16 and the current time is before the deactivation date. With feature 13 present,
' IsMachineCodeValid compares against the user-and-domain encoding instead of the base machine
' check.
Imports LogicNP.CryptoLicensing
Imports LorviLin.Common.Config
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Config

Namespace Tools.Licensing
    Public Class CryptoLicenseWrapper
        Inherits CryptoLicense
        Implements ICryptoLicenseWrapper

        ''' <summary>
        ''' Days added to DateExpires to get the deactivation date for non-trial licenses with a
        ''' finite expiry.
        ''' </summary>
        Private Const GracePeriodInDays As Integer = 1

        Private Sub New(registryKey As String)
            MyBase.New(LicenseStorageMode.ToRegistry, ClientSettings.ClientSettingsHelper.GetInstance().ValidationKey)
            Me.RegistryStoragePath = registryKey
        End Sub

        Public ReadOnly Property IsOptionActive(licensingOption As LicensingOptions) As Boolean Implements ICryptoLicenseWrapper.IsOptionActive
            Get
                ' Outside tests, when feature 5 is present, every option answer comes from
                ' DebugActiveOptions instead of the license's own features.
                If Not EnvironmentDetector.IsRunningFromTests AndAlso MyBase.IsFeaturePresentEx(5) Then
                    Return DebugActiveOptions.IsOptionActivated(licensingOption)
                End If

                If licensingOption = LicensingOptions.ExcelModelingTools Then
                    ' ExcelModelingTools also counts as active when feature 4 is present.
                    Return MyBase.IsFeaturePresentEx(licensingOption) OrElse MyBase.IsFeaturePresentEx(4)
                End If

                Return MyBase.IsFeaturePresentEx(licensingOption)
            End Get
        End Property

        Public Overrides ReadOnly Property Status As LicenseStatus
            Get
                If IsInDebugOrInGracePeriod() Then
                    Return LicenseStatus.Valid
                End If

                Return MyBase.Status
            End Get
        End Property

        Private Function IsInDebugOrInGracePeriod() As Boolean
            Return (EnvironmentDetector.Debug AndAlso MyBase.Status = CType(524288, LicenseStatus)) OrElse IsLicenseInGracePeriod()
        End Function

        Private Function IsLicenseInGracePeriod() As Boolean
            Return MyBase.Status = CType(16, LicenseStatus) AndAlso (DateTime.Now < GetDeactivationDate())
        End Function

        Private Function GetDeactivationDate() As DateTime
            ' Trial licenses get no extra days: their deactivation date is the expiry itself. This
            ' check goes through IsOptionActive, so the feature 5 override applies here too.
            If IsOptionActive(LicensingOptions.Trial) Then
                Return MyBase.DateExpires
            End If

            ' DateTime.MaxValue is returned unchanged because AddDays on it would throw an
            ' out-of-range exception.
            If MyBase.DateExpires = DateTime.MaxValue Then
                Return MyBase.DateExpires
            End If

            ' For example, an expiry at noon gives a deactivation time at noon the following day.
            Return MyBase.DateExpires.AddDays(GracePeriodInDays)
        End Function

        Public Overrides Function IsMachineCodeValid() As Boolean
            ' Without feature 13, the base machine-code check decides. With it, the stored code
            ' must equal the user-and-domain encoding byte for byte.
            If Not MyBase.IsFeaturePresentEx(13) Then Return MyBase.IsMachineCodeValid()
            'When users logs in using a microsoft account (cloud profile), windows user is changing each time : we have to check that the domain is always the same
            'else you would have to reactivate lorvilin on every microsoft account login !
            Dim userAndDomainEncode As Byte() = ObjRequest.UserAndDomainEncode()
            Dim match As Boolean = MyBase.MachineCode.SequenceEqual(userAndDomainEncode)
            If Not match Then
                ' On a mismatch, both values are logged as ASCII text and as space-separated
                ' decimal bytes before False is returned.
                Log.[Error]($"License ""{NameOf(MachineCode)}"" was '{System.Text.Encoding.ASCII.GetString(MyBase.MachineCode)}' but ""{NameOf(userAndDomainEncode)}"" was '{System.Text.Encoding.ASCII.GetString(userAndDomainEncode)}'")
                Log.Info($"{NameOf(MachineCode)} byte array: {String.Join(" ", MyBase.MachineCode)}")
                Log.Info($"{NameOf(userAndDomainEncode)} byte array: {String.Join(" ", userAndDomainEncode)}")
            End If
            Return match
        End Function

        Public Shared Function GetLicence(registryKey As String) As CryptoLicenseWrapper
            Try
                Dim license As New CryptoLicenseWrapper(registryKey)
                ' Any exception while constructing or loading is swallowed. Nothing therefore
                ' means either no loadable license or a failure.
                If license.Load() Then Return license
            Catch
            End Try

            Return Nothing
        End Function

        Public Shared Function GetMachineCode() As String
            Dim l As New CryptoLicenseWrapper(LicenseInRegistry.GetCurrentUserStorageKeyPath())
            ' Builds a throwaway instance on the current user's storage key only to read this
            ' machine's code string.
            Return l.GetLocalMachineCodeAsString()
        End Function

        Public Shared Function FromString(lic As String) As CryptoLicenseWrapper
            ' The code is trimmed, but nothing is loaded, signature-checked or validated here.
            Dim license As New CryptoLicenseWrapper(LicenseInRegistry.GetCurrentUserStorageKeyPath()) With {
                .LicenseCode = lic.Trim()
            }
            Return license
        End Function
    End Class
End Namespace
