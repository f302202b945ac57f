' Boolean-only decorator that reports a statistic after the wrapped update. A condition filters
' which updates are reported, and the new value can optionally be sent as metadata.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
''' <summary>
''' Specific value update command that tracks the value update statistics.
''' </summary>
Public Class WithStatTracking
    Inherits UpdateValueCommandDecoratorBase(Of Boolean)
    Private ReadOnly _lorvilinAction As LorviLinActions
    Private ReadOnly _trackingCondition As Func(Of Boolean, Boolean)
    ''' <summary>
    ''' Fallback used when no condition is given, so every update is tracked.
    ''' </summary>
    Private ReadOnly _defaultTrackingCondition As Func(Of Boolean, Boolean) = Function(newValue) True
    Private ReadOnly _sendMetadata As Boolean

    Public Sub New(wrappedCommand As IValueUpdateCommand(Of Boolean), lorvilinAction As LorviLinActions, trackingCondition As Func(Of Boolean, Boolean), sendMetadata As Boolean)
        MyBase.New(wrappedCommand)
        _lorvilinAction = lorvilinAction
        ' Passing Nothing tracks all updates; passing Function(v) v tracks only updates that set
        ' the option to True.
        _trackingCondition = If(trackingCondition, _defaultTrackingCondition)
        _sendMetadata = sendMetadata
    End Sub

    Protected Overrides Sub AfterWrappedCommandExecuted(newValue As Boolean)
        FireStatistic(newValue)
    End Sub

    Private Sub FireStatistic(newValue As Boolean)
        If Not _trackingCondition.Invoke(newValue) Then Exit Sub

        ' When sendMetadata is False, the action is tracked with Nothing as its metadata.
        Dim metadata = If(_sendMetadata, New TocOptionsStatisticsMetadata(newValue), Nothing)
        StatsTracker.TrackSingleAction(_lorvilinAction, metadata)
    End Sub
End Class
End Namespace
