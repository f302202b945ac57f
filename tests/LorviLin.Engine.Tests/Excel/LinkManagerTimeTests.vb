Imports LorviLin.Common.Language
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Helpers
Imports Xunit

Namespace Excel
    ''' <summary>
    ''' The link manager tells how long ago each link was updated, and how long that text stays
    ''' right before it must be shown again.
    ''' </summary>
    Public Class LinkManagerTimeTests
        Public Sub New()
            ExcelCommonMessages.SetTranslations("en")
        End Sub

        <Fact>
        Public Sub TheTextNamesTheWholeUnitsElapsedAndLastsUntilTheNextOne()
            Dim lastUpdate As New Date(2026, 1, 10, 9, 0, 0)

            Dim minutes = TimeHelper.GetUserFriendlyTimeSensitiveTimeText(lastUpdate.AddMinutes(5).AddSeconds(20), lastUpdate)
            Assert.Equal(String.Format(ExcelCommonMessages.ExcelLinkManager.XMinutesAgo, 5), minutes.Data)
            Assert.Equal(TimeSpan.FromSeconds(40), minutes.RemainingLifespan)

            Dim months = TimeHelper.GetUserFriendlyTimeSensitiveTimeText(lastUpdate.AddDays(95), lastUpdate)
            Assert.Equal(String.Format(ExcelCommonMessages.ExcelLinkManager.XMonthsAgo, 3), months.Data)
            Assert.Equal(TimeSpan.FromDays(25), months.RemainingLifespan)
        End Sub

        <Fact>
        Public Sub AnUpdateDatedAfterNowCountsAsJustNow()
            Dim now As New Date(2026, 1, 10, 9, 0, 0)
            Dim text = TimeHelper.GetUserFriendlyTimeSensitiveTimeText(now, now.AddSeconds(30))
            Assert.Equal(ExcelCommonMessages.ExcelLinkManager.JustNow, text.Data)
            Assert.True(text.RemainingLifespan > TimeSpan.FromMinutes(1))
        End Sub

        <Fact>
        Public Sub TheFilterIntervalsCountCalendarMonthsAndExcludeTheExactHour()
            Dim start As New Date(2026, 1, 31, 12, 0, 0)
            Assert.False(TimeIntervalModule.Is(start, TimeIntervalModule.TimeInterval.MoreThanOneMonthAgo, New Date(2026, 2, 28, 11, 0, 0)))
            Assert.True(TimeIntervalModule.Is(start, TimeIntervalModule.TimeInterval.MoreThanOneMonthAgo, New Date(2026, 2, 28, 13, 0, 0)))
            Dim oneHourLater = start.AddHours(1)
            Assert.False(TimeIntervalModule.Is(start, TimeIntervalModule.TimeInterval.LessThanOneHourAgo, oneHourLater))
            Assert.False(TimeIntervalModule.Is(start, TimeIntervalModule.TimeInterval.MoreThanOneHourAgo, oneHourLater))
        End Sub
    End Class
End Namespace
