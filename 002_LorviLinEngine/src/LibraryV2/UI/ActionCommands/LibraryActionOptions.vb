Namespace LibraryV2.UI.ActionCommands
    ''' <summary>Options which can be used when executing add-ins from the library (ex: caption insertion)</summary>
    Public Class LibraryActionOptions
        ''' <summary>If <c>False</c>, the add-in displays windows instead of alerts</summary>
        ''' <remarks>If the add-in does not support the <c>DisplayAlerts</c> option, no windows are displayed and the add-in will not ask for extra parameters</remarks>
        Public DisplayAlerts As Boolean = True
    End Class

End Namespace
