' Start takes a callback for when unpacking ends, and IsUnpacking reports whether it still runs.
Namespace Config.UpdateSystem.Controllers.Interfaces
    Public Interface IUnpacker
        Sub Start(callbackOnOver As Action)
        Function IsUnpacking() As Boolean
    End Interface
End Namespace
