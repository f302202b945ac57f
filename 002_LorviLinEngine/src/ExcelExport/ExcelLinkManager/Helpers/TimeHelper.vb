' Turns the time elapsed since a modification into a localized relative text (minutes, hours,
' days, months or years ago), paired with how long that text stays correct. Callers can use
' RemainingLifespan to know when to ask again. Months count as 30 days and years as 365 days, with
' no calendar lengths.
Imports LorviLin.Common
Imports LorviLin.Common.Language

Namespace ExcelExport.ExcelLinkManager.Helpers
Public Class TimeHelper
    Private Const NumberOfDaysInAYear As Integer = 365
    Private Const NumberOfDaysInAMonth As Integer = 30
    Public Shared Function GetUserFriendlyTimeSensitiveTimeText(now As Date, lastModification As Date) As TimeSensitiveData(Of String)
        ' A lastModification later than now gives a negative span, which falls into the first
        ' case.
        Dim timeSinceLastModification As TimeSpan = now - lastModification
        Select Case timeSinceLastModification
            Case < TimeSpan.FromMinutes(1) : Return New TimeSensitiveData(Of String)(ExcelCommonMessages.ExcelLinkManager.JustNow, TimeSpan.FromMinutes(1) - timeSinceLastModification)
            Case < TimeSpan.FromMinutes(2) : Return New TimeSensitiveData(Of String)(ExcelCommonMessages.ExcelLinkManager.OneMinuteAgo, TimeSpan.FromMinutes(2) - timeSinceLastModification)
            ' Below one hour, the Minutes component is the whole minute count. For 5 min 20 s the
            ' text uses 5 and stays valid for 6 min minus 5 min 20 s, which is 40 s.
            Case < TimeSpan.FromHours(1) : Return New TimeSensitiveData(Of String)(String.Format(ExcelCommonMessages.ExcelLinkManager.XMinutesAgo, timeSinceLastModification.Minutes), TimeSpan.FromMinutes(timeSinceLastModification.Minutes + 1) - timeSinceLastModification)
            Case < TimeSpan.FromHours(2) : Return New TimeSensitiveData(Of String)(ExcelCommonMessages.ExcelLinkManager.OneHourAgo, TimeSpan.FromHours(2) - timeSinceLastModification)
            ' For 3 h 10 min the text uses 3 and expires after 4 h minus 3 h 10 min, which is 50
            ' min.
            Case < TimeSpan.FromDays(1) : Return New TimeSensitiveData(Of String)(String.Format(ExcelCommonMessages.ExcelLinkManager.XHoursAgo, timeSinceLastModification.Hours), TimeSpan.FromHours(timeSinceLastModification.Hours + 1) - timeSinceLastModification)
            Case < TimeSpan.FromDays(2) : Return New TimeSensitiveData(Of String)(ExcelCommonMessages.ExcelLinkManager.OneDayAgo, TimeSpan.FromDays(2) - timeSinceLastModification)
            Case < TimeSpan.FromDays(NumberOfDaysInAMonth) : Return New TimeSensitiveData(Of String)(String.Format(ExcelCommonMessages.ExcelLinkManager.XDaysAgo, timeSinceLastModification.Days), TimeSpan.FromDays(timeSinceLastModification.Days + 1) - timeSinceLastModification)
            Case < TimeSpan.FromDays(2 * NumberOfDaysInAMonth) : Return New TimeSensitiveData(Of String)(ExcelCommonMessages.ExcelLinkManager.OneMonthAgo, TimeSpan.FromDays(2 * NumberOfDaysInAMonth) - timeSinceLastModification)
            Case < TimeSpan.FromDays(NumberOfDaysInAYear)
                ' Counts whole 30-day blocks: 95 days gives Floor(95 / 30) = 3 months, and the
                ' text stays valid until 120 days, about 25 days more.
                Dim months As Integer = Convert.ToInt32(Math.Floor(timeSinceLastModification.Days / NumberOfDaysInAMonth))
                Return New TimeSensitiveData(Of String)(String.Format(ExcelCommonMessages.ExcelLinkManager.XMonthsAgo, months), TimeSpan.FromDays((months + 1) * NumberOfDaysInAMonth) - timeSinceLastModification)
            Case < TimeSpan.FromDays(2 * NumberOfDaysInAYear) : Return New TimeSensitiveData(Of String)(ExcelCommonMessages.ExcelLinkManager.OneYearAgo, TimeSpan.FromDays(2 * NumberOfDaysInAYear) - timeSinceLastModification)
            Case Else
                ' 800 days gives Floor(800 / 365) = 2 years, and the next change comes at 1095
                ' days, 295 days later.
                Dim years As Integer = Convert.ToInt32(Math.Floor(timeSinceLastModification.Days / NumberOfDaysInAYear))
                Return New TimeSensitiveData(Of String)(String.Format(ExcelCommonMessages.ExcelLinkManager.XYearsAgo, years), TimeSpan.FromDays((years + 1) * NumberOfDaysInAYear) - timeSinceLastModification)
        End Select
    End Function
End Class
End Namespace
