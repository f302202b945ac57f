' Holds the most recently fetched PresentationColors from an injected provider and raises Updated
' after each fetch succeeds. UpdateAsync runs the provider's asynchronous fetch on the thread
' pool, stores the result and then raises the event. GetCachedData only returns the stored value,
' which is Nothing until the first fetch finishes. A call made while a fetch is already running
' returns at once.
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.ColorProviders

Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.CachedColors
    Public Class CachedColorsPresentation
        Implements ICached(Of PresentationColors)

        Private ReadOnly _presentationColorsProvider As IPresentationColorsProvider
        Private _presentationColors As PresentationColors
        Private _taskIsRunning As Boolean

        Public Sub New(presentationColorsProvider As IPresentationColorsProvider)
            _presentationColorsProvider = presentationColorsProvider
            _taskIsRunning = False
        End Sub

        Public Event Updated() Implements ICached(Of PresentationColors).Updated

        Public Function GetCachedData() As PresentationColors Implements ICached(Of PresentationColors).GetCachedData
            Return _presentationColors
        End Function

        Public Async Function UpdateAsync() As Task Implements ICached(Of PresentationColors).UpdateAsync
            ' The early exit returns an already completed task, so awaiting a second call does not
            ' wait for the running fetch's result.
            If _taskIsRunning Then
                Exit Function
            End If
            _taskIsRunning = True
            Try
                _presentationColors = Await Task.Run(Async Function() Await _presentationColorsProvider.GetPresentationColorsAsync())
                ' The event is raised after the field is assigned, so handlers that call
                ' GetCachedData see the new colors; if the provider throws, the field keeps its
                ' old value and no event is raised.
                RaiseEvent Updated()
            Finally
                ' Clearing the flag in Finally lets later calls fetch again even after a failed
                ' fetch.
                _taskIsRunning = False
            End Try
        End Function


    End Class
End Namespace
