' Read-only list entry pairing a key string with its display name, optionally carrying the item's
' member values as Data; all three are set once in the constructor.
Namespace PowerPoint.TemplateWizard.ContentProviders
Public Class WizardListItem
    Implements IWizardListItem

    Public ReadOnly Property KeyString As String Implements IWizardListItem.KeyString
    Public ReadOnly Property DisplayName As String Implements IWizardListItem.DisplayName
    Public ReadOnly Property Data As ItemMembersValueByName

    Public Sub New(key As String, displayName As String, Optional data As ItemMembersValueByName = Nothing)
        _KeyString = key
        _DisplayName = displayName
        _Data = data
    End Sub
End Class
End Namespace
