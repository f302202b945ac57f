Namespace ExcelExport.ExcelLinkManager
    ''' <summary>
    ''' A page of the Excel link manager pane that the navigation service shows, stacks and
    ''' disposes when it is left.
    ''' </summary>
    Public Interface IPageViewModel
        Inherits IDisposable

        ''' <summary>Loads what the page shows; a failure is reported by the page itself.</summary>
        Function TryInitializeAsync() As Task
    End Interface
End Namespace
