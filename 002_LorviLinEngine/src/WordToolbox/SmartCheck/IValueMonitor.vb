Namespace WordToolbox.SmartCheck
    ''' <summary>
    ''' A value whose changes can be listened to (see ValueMonitor).
    ''' </summary>
    Public Interface IValueMonitor(Of T)
        Event ValueChanged As ValueChangedDelegate(Of T)
        Property Value As T
    End Interface
End Namespace
