' Wraps another checker so that an exception from its Check yields no warnings instead of
' propagating. The first failure also records a technical statistic. Failures are logged until a
' per-instance count reaches five, at which point a final notice is logged and any further
' failures are silent.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck.Checkers
Public Class CheckerCatchingExceptions(Of T As ILocation)
    Implements IChecker(Of T)

    ''' <summary>
    ''' Gets the name of the checker, with a format compatible with usage statistics
    ''' </summary>
    Public ReadOnly Property Name As String Implements IChecker(Of T).Name

    Private Const MaximumNumberOfOccurencesToLog As Integer = 5

    ''' <summary>
    ''' Counts logged failures for this wrapper instance only; it stops growing at
    ''' MaximumNumberOfOccurencesToLog.
    ''' </summary>
    Private _errorCount As Integer

    Public ReadOnly Property InnerChecker As IChecker(Of T)

    Public Sub New(checker As IChecker(Of T))
        _innerChecker = checker

        ' NameOf on the generic type gives its bare name, so the result is
        ' "CheckerCatchingExceptions(Of ", followed by the inner checker's name and ")".
        Me._Name = $"{ NameOf(CheckerCatchingExceptions(Of T))}(Of {checker.Name})"
    End Sub

    Public Function Check(location As T) As IEnumerable(Of IWarning(Of ILocation)) Implements IChecker(Of T).Check
        Try
            Return _innerChecker.Check(location)

        Catch ex As Exception
            If _errorCount < MaximumNumberOfOccurencesToLog Then
                ' Must run before IncrementErrorCount, since it only tracks while the count is
                ' still zero.
                TrackTechnicalStatOnError()

                LogError(ex)
                IncrementErrorCount()
            End If

            Return Enumerable.Empty(Of IWarning(Of ILocation))()
        End Try
    End Function

    Private Sub IncrementErrorCount()
        _errorCount += 1

        ' Fires once, when the fifth failure is logged, because the count never passes the limit.
        If _errorCount = MaximumNumberOfOccurencesToLog Then
            Log.Error($"This error has been logged {MaximumNumberOfOccurencesToLog} times and will not longer be reported.")
        End If
    End Sub

    Private Sub LogError(ex As Exception)
        Dim message As String = $"SlideCheck ({InnerChecker.Name}) {TypeName(ex)} : {ex.Message}"
        Log.Error(message)
    End Sub

    Private Sub TrackTechnicalStatOnError()
        Dim message As String = $"Slide Check Error - {InnerChecker.Name}"

        If _errorCount = 0 Then
            Stats.Tracking.StatsTracker.TrackTechnicalStat(message)
        End If
    End Sub
End Class
End Namespace
