Imports Newtonsoft.Json
Imports LorviLin.Engine.Tools.Server

Namespace Activation
    ''' <summary>
    ''' Turns the body of a refused activation request into a known error kind. Case is ignored; an
    ''' unknown type throws ArgumentException.
    ''' </summary>
    Friend NotInheritable Class ServerActivationErrorInterpreter
        Private Sub New()
        End Sub

        Friend Shared Function GetServerErrorType(responseJsonContent As String) As ActivationErrorTypes
            Dim response As ServerRequestResponseContent = JsonConvert.DeserializeObject(Of ServerRequestResponseContent)(responseJsonContent)
            Select Case response.Type.ToUpperInvariant()
                Case "ACTIVATION.ERROR.COWORKER_IS_EMPTY"
                    Return ActivationErrorTypes.CoworkerIsEmpty
                Case "ACTIVATION.ERROR.COWORKER_NOT_FOUND"
                    Return ActivationErrorTypes.CoworkerNotFound
                Case "ACTIVATION.ERROR.NO_ACCOUNT"
                    Return ActivationErrorTypes.NoAccount
                Case "ACTIVATION.ERROR.NO_ADMIN"
                    Return ActivationErrorTypes.NoAdmin
                Case "ACTIVATION.ERROR.NO_MAIL_SENT"
                    Return ActivationErrorTypes.NoMailSent
                Case Else
                    Throw New ArgumentException($"Activation request unknown error type: {response.Type}")
            End Select
        End Function
    End Class
End Namespace
