' Exposes one operation that switches the binaries.
Namespace Tools.AutoUpdate
Public Interface IUpdater
    Sub SaferSwitchBinaries()
End Interface
End Namespace
