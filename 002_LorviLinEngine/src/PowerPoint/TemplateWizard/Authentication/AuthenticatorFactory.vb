Imports LorviLin.Common.Authentication
Imports LorviLin.Common.Network.WebRequest

Namespace PowerPoint.TemplateWizard.Authentication
    ''' <summary>
    ''' The authenticator of a web service: none, the Windows user's (NTLM), or one of those the
    ''' wizard was given (user impersonation), by its id.
    ''' </summary>
    Public NotInheritable Class AuthenticatorFactory
        Private Sub New()
        End Sub

        Public Shared Function GetAuthenticator(authenticators As Dictionary(Of String, IAuthenticator), authentication As AuthenticationTypes, authenticatorId As String) As IAuthenticator
            Select Case authentication
                Case AuthenticationTypes.None
                    Return New AnonymousAuthenticator()
                Case AuthenticationTypes.Ntlm
                    Return New NtlmAuthenticator()
                Case Else
                    Dim authenticator As IAuthenticator = Nothing
                    If authenticatorId Is Nothing OrElse authenticators Is Nothing OrElse Not authenticators.TryGetValue(authenticatorId, authenticator) Then
                        Throw New TemplateWizardException($"Template Wizard Configuration: no authenticator named {authenticatorId}")
                    End If
                    Return authenticator
            End Select
        End Function
    End Class
End Namespace
