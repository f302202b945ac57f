Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Licensing.WebRequests
Imports LorviLin.Common.Extensions

Namespace Tools.Licensing
    Friend Class AutomaticActivation

        Public Shared Sub LaunchLicenseUpdate()
            Dim currentUserInfo As UserInfo = UserInfo.CreateInstance(False)

            ' At first activation, the LS Admin did not receive the email address of the user.
            ' We have to update it, to check if user is in a Team or ActiveDirectory license. In this case, we could try to get access to assigned licenses
            Dim firstTimeAutomaticActivation As IFirstTimeAutomaticActivation = LicensingModule.GetFirstTimeAutomaticActivation()
            ' This call finishes on the calling thread before the background update is queued.
            firstTimeAutomaticActivation.UpdateMailUsingAdIfFirstTimeActivation(currentUserInfo)

            Dim updateLicenseProcess As UpdateLicenseProcess = LicensingModule.GetUpdateLicenseProcess()

            ' The licence update runs on a thread-pool task that this method does not await.
            ' HandleException is passed as the failure handler, so the method returns before the
            ' update ends.
            Task.Run(Function() updateLicenseProcess.UpdateLicenseAutomaticallyAsync(currentUserInfo)).
                FireAndForget(AddressOf HandleException)

        End Sub

        Private Shared Sub HandleException(ex As Exception)
            Log.[Error]($"Exception during automatic activation: {ex.Message}", ex)
        End Sub

    End Class
End Namespace
