Imports LorviLin.Common.Language
Imports Ninject
Imports LorviLin.Engine.Activation.Contracts

Namespace Tools.Licensing

    ''' <summary>
    ''' Class which creates and opens an instance of RenewalReminder Window
    ''' </summary>
    Friend Class RenewalReminderHelper
        Implements IRenewalReminderHelper

        ''' <summary>
        ''' Wait in milliseconds before the reminder opens: 1000 ms is 1 s.
        ''' </summary>
        Private Const DelayUntilApplicationVisible As Integer = 1000

        ''' <summary>
        ''' Show renewal reminder if needed
        ''' </summary>
        ''' <returns>Task</returns>
        Public Async Function ShowRenewalReminderIfNeededAsync() As Task Implements IRenewalReminderHelper.ShowRenewalReminderIfNeededAsync
            ' IsItTimeToSuggestRenewal records the warning time whenever it returns True. The
            ' daily gate therefore moves even if the window later fails to open.
            If Not Schedule.IsItTimeToSuggestRenewal() Then Return

            Await ShowRenewalReminderAsync()

        End Function

        ''' <summary>
        ''' Get the Title for Renewal Reminder View
        ''' </summary>
        ''' <returns>Corresponding title according to License Remaining days </returns>
        Private Shared Function GetTitle() As String
            ' Zero or less selects the "expires today" texts. RemainingDays rounds up, so an
            ' expiry 0.4 days in the past gives 0.
            Dim remainingDays As Integer = Schedule.RemainingDays
            If remainingDays > 0 Then
                Dim titleText As String = If(OptionSystem.IsTrial,
                                             Messages.Instance.Licensing.TrialExpiresInXx,
                                             Messages.Instance.Licensing.LicenseExpiresInXx)

                ' String.Format fills the {0} placeholder of the message. A message without a
                ' placeholder comes back unchanged.
                Dim remainingDaysText As String = Messages.Instance.DateTime.ToNumberOfDays(remainingDays)

                Return String.Format(titleText, remainingDaysText)
            End If

            Return If(OptionSystem.IsTrial,
                      Messages.Instance.Licensing.TrialExpiresToday,
                      Messages.Instance.Licensing.LicenseExpiresToday)
        End Function

        ''' <summary>
        ''' Get the Subtitle for Renewal Reminder View
        ''' </summary>
        ''' <returns>Corresponding subtitle according to License type</returns>
        Private Shared Function GetSubtitle() As String
            Return If(OptionSystem.IsTrial,
                      Messages.Instance.Licensing.TrialRenewalSubtitle,
                      Messages.Instance.Licensing.LicenseRenewalSubtitle)
        End Function

        ''' <summary>
        ''' Open RenewalReminder Windows
        ''' </summary>
        ''' <returns></returns>
        Private Shared Async Function ShowRenewalReminderAsync() As Task
            Await Task.Delay(DelayUntilApplicationVisible)
            ' The delay runs before the dispatcher call. ShowDialog blocks inside the delegate
            ' until the user closes the window.
            Await Engine.Instance.MainThreadDispatcher.InvokeAsync(Sub()
                                                                       ' GetTitle and GetSubtitle are evaluated here, after
                                                                       ' the delay, so the day count reflects the moment
                                                                       ' the window is built.
                                                                       Dim window As New Activation.UI.Views.RenewalReminder(GetTitle, GetSubtitle)
                                                                       window.ShowDialog()
                                                                   End Sub)
        End Function

    End Class
End Namespace
