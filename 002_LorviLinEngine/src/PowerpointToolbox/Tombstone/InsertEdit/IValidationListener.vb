' Told when an insert/edit view model needs its error message refreshed; the view model passes
' itself as sender.
Imports LorviLin.Engine.PowerpointToolbox.Tombstone.InsertEdit.ViewModels

Namespace PowerpointToolbox.Tombstone.InsertEdit
Public Interface IValidationListener
    Sub RefreshErrorMessageAndNotify(sender As BaseInsertEditViewModel)
End Interface
End Namespace
