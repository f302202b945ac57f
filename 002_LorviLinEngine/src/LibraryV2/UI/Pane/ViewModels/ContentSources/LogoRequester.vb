Imports System.Threading.Tasks
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Common.Network
Imports LorviLin.ContentRepository.Tombstone.Connectors.Brandfetch
Imports LorviLin.Engine.Tools
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources
    ''' <summary>
    ''' Asks the user for the website of a company whose logo is missing, and requests that
    ''' domain from the logo service, which then indexes it.
    ''' </summary>
    Public Class LogoRequester

        Public Sub RequestLogo()
            StatsTracker.TrackSingleAction(LorviLinActions.PPT_ClickRequestLogoBrandfetch)

            Dim website = InputBox(Messages.PowerPoint.ContentSource.RequestLogoDescription, Messages.PowerPoint.ContentSource.RequestLogo)
            If String.IsNullOrWhiteSpace(website) Then
                Return
            End If

            RequestDomainAsync(PathHelper.GetDomainFromUrl(website.Trim())).FireAndForget()
        End Sub

        Private Shared Async Function RequestDomainAsync(domain As String) As Task
            Dim currentUserInfo = UserInfo.GetCurrentInstance
            Dim userIdentificationInfo = New UserIdentificationInfoDTO() With {
                .CodeClient = currentUserInfo.CodeClient,
                .Mail = currentUserInfo.Mail,
                .MachineCode = currentUserInfo.CodeMachine
            }
            Await New BrandfetchProxy(userIdentificationInfo).GetLogosAsync(BrandfetchProxy.DomainSearchIndicator & domain, 1)
        End Function
    End Class
End Namespace
