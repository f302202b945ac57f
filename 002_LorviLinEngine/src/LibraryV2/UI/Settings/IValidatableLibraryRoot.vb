Namespace LibraryV2.UI.Settings
    ''' <summary>
    ''' A library entry of the settings whose name and path are checked before they are saved.
    ''' </summary>
    Public Interface IValidatableLibraryRoot
        Property FriendlyName As String
        Property Path As String
    End Interface
End Namespace
