' Adds timing to the base dialog: a stopwatch runs from ShowDialog until Close, which reports the
' elapsed time for the configured action.
Imports System.Windows
Imports LorviLin.Stats.Tracking

Namespace Activation.UI
Public Class TrackedLorviLinWindow
    Inherits LorviLinWindow

    Private ReadOnly _lorviLinAction As LorviLinActions
    Private ReadOnly _watch As Stopwatch

    Protected Sub New(lorviLinAction As LorviLinActions, Optional owner As Window = Nothing)
        MyBase.New(owner)
        _lorviLinAction = lorviLinAction
        _watch = New Stopwatch()
    End Sub

    Public Overrides Sub ShowDialog()
        _watch.Start()
        MyBase.ShowDialog()
    End Sub

    ''' <summary>
    ''' The watch stops before reporting so the duration excludes the base close and the focus
    ''' handling.
    ''' </summary>
    Protected Overrides Sub Close()
        _watch.Stop()
        StatsTracker.TrackSingleAction(_lorviLinAction, New WindowDurationMetadata(_watch.Elapsed))
        MyBase.Close()
    End Sub
End Class
End Namespace
