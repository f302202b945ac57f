' Sets the zoom of each Excel window passed to Prepare to the value held in the shared
' PrepareSettings instance. Each window is counted as one success or one failure in a report that
' persists across calls. The updater is created lazily from the first window seen and reused for
' the rest. Progress moves forward after every window, whether or not setting the zoom threw.
Imports Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Modeling.Prepare.PrepareActions
    Friend Class ZoomResetPrepareAction
        Inherits PrepareAction(Of Window)

        Private Const ActionType As PrepareActionType = PrepareActionType.ZoomReset
        ''' <summary>
        ''' This field starts as Nothing and is built on the first Prepare call, since it needs a
        ''' window to construct.
        ''' </summary>
        Private _prepareWaitFormUpdater As PrepareWaitFormUpdater.WindowWorksheetPrepareWaitFormUpdater
        Private ReadOnly _report As New PrepareWaitFormUpdater.SimplePrepareReport(Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.ZoomResetSuccess,
                                                                 Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.ZoomResetFailure,
                                                                 Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.ZoomResetSuccessPlural,
                                                                 Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.ZoomResetFailurePlural,
                                                                 False)

        Friend Overrides ReadOnly Property CheckRange As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Overrides ReadOnly Property Description As String
            Get
                Return Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanAction.ZoomResetDescription
            End Get
        End Property

        Protected Overrides Sub Prepare(window As Window)
            If _prepareWaitFormUpdater Is Nothing Then _prepareWaitFormUpdater = New PrepareWaitFormUpdater.WindowWorksheetPrepareWaitFormUpdater(_report, window, ActionType)

            Try
                ' The target zoom is read from the settings on every call, so a change to
                ' PrepareSettings takes effect on the next window.
                window.Zoom = PrepareSettings.Instance.Zoom
                _report.Success += 1
            Catch ex As Exception
                Common.Logging.Log.Error("couldn't reset zoom", ex)
                _report.Failed += 1
                _prepareWaitFormUpdater.Fail()
            End Try
            ' This is reached after both branches, so each window advances progress once.
            _prepareWaitFormUpdater.SetProgress()
        End Sub
    End Class
End Namespace
