Imports LorviLin.Engine.LibraryV2.LibraryRoots

Namespace LibraryV2.UI.ActionCommands
    ''' <summary>
    ''' Checking has a side effect: on failure the user is warned, so calling it twice can show two
    ''' messages.
    ''' </summary>
    Public Interface IAdminActionPermission

        ''' <summary>
        ''' Displays a message to the user if he can't perform an administration action
        ''' </summary>
        ''' <returns>True if we can perform the action (with admin rights)</returns>
        Function CheckAdministrationPossibleOrWarn() As Boolean

    End Interface
End Namespace
