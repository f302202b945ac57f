Imports System.Threading.Tasks
Imports LorviLin.Common.Config
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.Licensing.Models
Imports LorviLin.Engine.Tools.Licensing.WebRequests

Namespace Activation
    ''' <summary>
    ''' What the activation screen does: activate with a licence code, ask the server for the
    ''' licence of an email address, or send an activation request to the licence administrators,
    ''' at most once every two days.
    ''' </summary>
    Friend Class ActivationController
        Private Const DaysBetweenRequests = 2

        Private ReadOnly _systemState As ISystemState

        Public Sub New(systemState As ISystemState)
            _systemState = systemState
        End Sub

        ''' <summary>
        ''' False for two days after a request was sent, compared in UTC.
        ''' </summary>
        Public ReadOnly Property CanSendActivationRequest As Boolean
            Get
                Return Not (_systemState.LastActivationRequestSent.HasValue AndAlso
                            _systemState.LastActivationRequestSent.Value.AddDays(DaysBetweenRequests) > Date.UtcNow)
            End Get
        End Property

        Public ReadOnly Property LastSentActivationRequestDate As String
            Get
                Return _systemState.LastActivationRequestSent?.ToShortDateString()
            End Get
        End Property

        ''' <summary>
        ''' The web page where a user asks for a licence.
        ''' </summary>
        Public Shared Function GetActivationPage() As String
            Return EndPoints.GetDomain(ApiDomain.ActivationPage)
        End Function

        ''' <summary>
        ''' Stores the licence code; True only when it gives a valid licence.
        ''' </summary>
        Public Shared Function ActivateLorviLin(licenseCode As String) As Boolean
            Return LicensingModule.GetLicensingSystem().ActivateLorviLin(licenseCode)
        End Function

        ''' <summary>
        ''' Asks the server for the licence of the email and activates it when there is one.
        ''' </summary>
        Public Async Function ActivateWithUserInputEmailAsync(userMail As UserMail) As Task(Of LicensingRequestResult)
            Dim userInfo = Tools.UserInfo.GetCurrentInstance()
            userInfo.Mail = userMail.Address
            userInfo.MailOrigin = userMail.Origin
            Return Await LicensingModule.GetUpdateLicenseProcess().UpdateLicenseManuallyAsync(userInfo)
        End Function

        ''' <summary>
        ''' Sends the request and waits for the answer; a request that went through is remembered.
        ''' </summary>
        Public Function SendActivationRequest(userEmail As String, coworkerEmail As String) As ServerRequestResponse
            ' Run away from the calling (UI) thread, so that waiting here cannot block its continuations.
            Dim response = Task.Run(Function() ActivationEndpoint.SendActivationRequestAsync(userEmail, coworkerEmail)).Result
            If response.IsSuccess Then _systemState.LastActivationRequestSent = Date.UtcNow
            Return response
        End Function
    End Class
End Namespace
