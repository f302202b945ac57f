' Defines relative age buckets, their localized labels, and a test of whether a date falls in a
' bucket as seen from a given current time. A value outside the enum raises
' InvalidEnumArgumentException in both functions.
Imports System.ComponentModel
Imports LorviLin.Common
Imports LorviLin.Common.Language

Namespace ExcelExport.ExcelLinkManager.Helpers
Public Module TimeIntervalModule
    Public Enum TimeInterval
        LessThanOneHourAgo
        MoreThanOneHourAgo
        MoreThanOneDayAgo
        MoreThanOneWeekAgo
        MoreThanOneMonthAgo
        MoreThanThreeMonthsAgo
    End Enum
    ''' <summary>
    ''' Returns the corresponding localized message for a <see cref="TimeInterval"/>
    ''' </summary>
    ''' <param name="interval">the time interval</param>
    ''' <returns>the corresponding localized message</returns>
    ''' <exception cref="System.ComponentModel.InvalidEnumArgumentException"></exception>
    Public Function GetFriendlyTimeIntervalToDisplay(interval As TimeInterval) As String
        Select Case interval
            Case TimeInterval.LessThanOneHourAgo
                Return ExcelCommonMessages.ExcelLinkManager.LessThanOneHourAgo
            Case TimeInterval.MoreThanOneHourAgo
                Return ExcelCommonMessages.ExcelLinkManager.MoreThanOneHourAgo
            Case TimeInterval.MoreThanOneDayAgo
                Return ExcelCommonMessages.ExcelLinkManager.MoreThanOneDayAgo
            Case TimeInterval.MoreThanOneWeekAgo
                Return ExcelCommonMessages.ExcelLinkManager.MoreThanOneWeekAgo
            Case TimeInterval.MoreThanOneMonthAgo
                Return ExcelCommonMessages.ExcelLinkManager.MoreThanOneMonthAgo
            Case TimeInterval.MoreThanThreeMonthsAgo
                Return ExcelCommonMessages.ExcelLinkManager.MoreThanThreeMonthsAgo
            Case Else
                ' Reached for values such as CType(9, TimeInterval) that name no member.
                Throw New InvalidEnumArgumentException("timeInterval", interval, GetType(TimeInterval))
        End Select
    End Function
    ''' <summary>
    ''' Returns True if a <paramref name="start"/> is in interval from now
    ''' </summary>
    ''' <param name="start">a date</param>
    ''' <param name="in">a time interval</param>
    ''' <param name="current">the time now</param>
    ''' <returns>if start is in interval</returns>
    ''' <exception cref="System.ComponentModel.InvalidEnumArgumentException"></exception>
    Public Function [Is](start As Date, [in] As TimeInterval, current As Date) As Boolean
        ' The buckets overlap: a date two days old is in both MoreThanOneHourAgo and
        ' MoreThanOneDayAgo. Only LessThanOneHourAgo uses >, so a start exactly one hour before
        ' current is in neither of the two hour buckets.
        Select Case [in]
            ' A start later than current also counts as less than one hour ago.
            Case TimeInterval.LessThanOneHourAgo : Return start.AddHours(1) > current

            Case TimeInterval.MoreThanOneHourAgo : Return start.AddHours(1) < current

            Case TimeInterval.MoreThanOneDayAgo : Return start.AddDays(1) < current

            Case TimeInterval.MoreThanOneWeekAgo : Return start.AddDays(7) < current

            ' AddMonths uses calendar months, so one month from 31 January ends on the last day of
            ' February. TimeHelper instead uses fixed 30-day months.
            Case TimeInterval.MoreThanOneMonthAgo : Return start.AddMonths(1) < current

            Case TimeInterval.MoreThanThreeMonthsAgo : Return start.AddMonths(3) < current

            Case Else
                Throw New InvalidEnumArgumentException("TimeInterval", [in], GetType(TimeInterval))
        End Select
    End Function
End Module
End Namespace
