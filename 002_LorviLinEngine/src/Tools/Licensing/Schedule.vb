' Decides when to show a renewal reminder. The license must end within three days, and more than a
' day must have passed since the last warning. A True result stamps the warning date, so an
' immediate second call returns False.
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Activation.UI.Views

Namespace Tools.Licensing
    Friend Class Schedule

        Public Shared Function IsItTimeToSuggestRenewal() As Boolean

            Dim result As Boolean = IsLicenseExpiringSoon() AndAlso
                                    IsItTimeForDailyLicenseCheck()

            If result Then Config.LocalSettings.SystemState.Instance.DateOfLastLicenseWarning = DateTime.Now
            Return result
        End Function

        Private Shared Function IsLicenseExpiringSoon() As Boolean
            Return RemainingDays >= 0 AndAlso
                   RemainingDays < 4
        End Function

        Public Shared ReadOnly Property RemainingDays As Integer
            Get
                If Not LicensingSystem.HasLicenseAndIsActivated() Then
                    Return 0
                End If

                Dim license = LicensingSystem.GetLicense()

                If (license.HasDateExpires) Then
                    ' Partial days round up. With 2.1 days left this gives 3. A license that
                    ' expired hours ago gives 0, which still counts as expiring soon.
                    Return Math.Ceiling(license.DateExpires.Subtract(Now).TotalDays)
                End If

                ' No expiry date yields 1000, far outside the 0 to 3 reminder window.
                Return 1000
            End Get
        End Property

        Private Shared Function IsItTimeForDailyLicenseCheck() As Boolean
            Return Date.Now > Config.LocalSettings.SystemState.Instance.DateOfLastLicenseWarning.AddDays(1)
        End Function
    End Class
End Namespace
