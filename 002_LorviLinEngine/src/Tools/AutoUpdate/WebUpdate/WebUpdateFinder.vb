' Decides whether an update is available by asking the update service.
' GetUpdateToDownloadOrNothing gathers the channel, user info, certificate thumbprint and
' update-service flag, then passes them to the requester. It decrypts the AES-encrypted reply and
' deserializes it into a WebUpdate. Any exception along this path is logged and turned into
' Nothing, so callers only need a null check.
Imports LorviLin.Engine.Tools.AutoUpdate.Certificates

Namespace Tools.AutoUpdate.WebUpdate

    Public Class WebUpdateFinder
        Implements IUpdateFinder

        Private ReadOnly _webUpdateRequester As IWebUpdateRequester
        Private ReadOnly _certificateFinder As IAutoUpdateCertificateFinder
        Private ReadOnly _userInfoFinder As IUserInfoFinder
        Private ReadOnly _updateChannelFinder As IUpdateChannelFinder

        ''' <summary>
        ''' Guards fail fast at construction, so GetUpdateToDownloadOrNothing can use the four
        ''' collaborators without null checks.
        ''' </summary>
        Public Sub New(
                webUpdateRequester As IWebUpdateRequester,
                autoUpdateCertificateFinder As IAutoUpdateCertificateFinder,
                userInfoFinder As IUserInfoFinder,
                updateChannelFinder As IUpdateChannelFinder)
            If webUpdateRequester Is Nothing Then
                Throw New ArgumentNullException("webUpdateRequester")
            End If
            If autoUpdateCertificateFinder Is Nothing Then
                Throw New ArgumentNullException("autoUpdateCertificateFinder")
            End If
            If userInfoFinder Is Nothing Then
                Throw New ArgumentNullException("userInfoFinder")
            End If
            If updateChannelFinder Is Nothing Then
                Throw New ArgumentNullException("updateChannelFinder")
            End If

            _webUpdateRequester = webUpdateRequester
            _certificateFinder = autoUpdateCertificateFinder
            _userInfoFinder = userInfoFinder
            _updateChannelFinder = updateChannelFinder
        End Sub

        Public Function GetUpdateToDownloadOrNothing() As IUpdate Implements IUpdateFinder.GetUpdateToDownloadOrNothing
            Try
                Dim channel As UpdateChannel = _updateChannelFinder.GetDefaultUpdateChannel()
                ' Checked before any other work, so with channel None no certificate lookup or
                ' network request happens.
                If channel = UpdateChannel.None Then
                    LogInfo("Canceled because of user and/or application settings")
                    Return Nothing
                End If

                Dim info As UserInfo = _userInfoFinder.GetUserInfo()
                ' May be Nothing if the lookup failed; the request still goes ahead with Nothing
                ' passed on as the thumbprint.
                Dim lorviLinCertificate As String = TryGetCertificate()
                Dim updateServiceInstalled As Boolean = Common.Config.FileSystem.UpdateServiceIsInstalled()
                Dim encryptedJson As String = _webUpdateRequester.DoGetRequestAndReadResponse(channel, info, lorviLinCertificate, updateServiceInstalled)
                ' The requester returns Nothing when the HTTP call fails, so this check covers
                ' both a failed request and a blank body.
                If String.IsNullOrWhiteSpace(encryptedJson) Then
                    LogError("response is empty")
                    Return Nothing
                End If
                ' Decryption must come before deserialization, and a decryption error falls
                ' through to the outer Catch.
                Dim json As String = Global.Tools.Licensing.StringEncryption(Of System.Security.Cryptography.AesManaged).Decrypt(encryptedJson)
                Dim update As IUpdate = TryDeserialize(json)
                Return update
            Catch ex As Exception
                LogError("Unexpected exception", ex)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Returns the thumbprint of the certificate with the latest expiry date, or Nothing when
        ''' the finder throws. When EnvironmentDetector.Debug is set, it also logs where to find the
        ''' installation steps.
        ''' </summary>
        Private Function TryGetCertificate() As String
            Dim lorviLinCertificate As String

            Try
                lorviLinCertificate = _certificateFinder.GetThumbprintOfCertificateWithMaxExpiryDate()
            Catch ex As Exception
                LogError("Couldn't retrieve the thumbprint of the LorviLin Certificate with the latest expiry date", ex)
                If Common.Config.EnvironmentDetector.Debug Then
                    LogError($"TO INSTALL THE CERTIFICATE, PLEASE SEE THE COMMENTS IN THE CODE (look for {GetType(WebUpdateFinder).Name}.{NameOf(TryGetCertificate)})")
                    ' 1. Get LorviLinCertificate.cer and LorviLinCertificate.pfx separately
                    ' 2. Execute following command
                    '
                    '       CertificateTool.exe -install LorviLinCertificate.cer LorviLinCertificate.pfx
                    '
                End If
                lorviLinCertificate = Nothing
            End Try
            Return lorviLinCertificate
        End Function

        ''' <summary>
        ''' Restriction values are only logged here. The WebUpdate is returned unchanged whether it
        ''' is deactivated, limited or unrestricted, which leaves enforcement to the caller.
        ''' </summary>
        Private Function TryDeserialize(json As String) As IUpdate
            Try
                Dim update As Global.LorviLin.Engine.Tools.AutoUpdate.WebUpdate.WebUpdate = JsonSerializer(Of Global.LorviLin.Engine.Tools.AutoUpdate.WebUpdate.WebUpdate).Deserialize(json)
                ' A response without restriction data makes the next line throw, so the whole
                ' update is logged as undeserializable and Nothing is returned.
                Dim updateRestrictionInfo As UpdateRestrictionInformations = update.RestrictionInformations
                If updateRestrictionInfo.UpdateRestriction = UpdateRestriction.Deactivated Then
                    LogInfo($"AutoUpdate is deactivated remotely for this user or account ({Config.ClientSettings.ClientSettingsHelper.GetClientCode()})")
                ElseIf updateRestrictionInfo.UpdateRestriction = UpdateRestriction.Limited Then
                    LogInfo($"AutoUpdate is limited to version {updateRestrictionInfo.VersionLimit} for this user or account ({Config.ClientSettings.ClientSettingsHelper.GetClientCode()})")
                End If
                Return update
            Catch ex As Exception
                ' The full decrypted JSON goes into the error log.
                LogError($"Unable to deserialize JSON: {json}", ex)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Both log helpers prefix messages with [AutoUpdate] and the class name, so entries from
        ''' this finder can be filtered.
        ''' </summary>
        Private Sub LogError(message As String, Optional exception As Exception = Nothing)
            Common.Logging.Log.Error($"[AutoUpdate] {GetType(WebUpdateFinder).Name}: {message}", exception)
        End Sub

        Private Sub LogInfo(message As String)
            Common.Logging.Log.Info($"[AutoUpdate] {GetType(WebUpdateFinder).Name}: {message}")
        End Sub
    End Class
End Namespace
