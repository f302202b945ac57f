Namespace Tools.ShortCuts
    ''' <summary>
    ''' The keyboard state a key's text is read with. Unspecified reads the live state; every other
    ''' value reads a clean state (no Ctrl or Alt) with the Shift key as named, so Ctrl does not turn
    ''' the key into a control character.
    ''' </summary>
    Public Enum ForcedKeyState
        Unspecified
        ''' <summary>No modifier.</summary>
        None
        ''' <summary>Shift released.</summary>
        Up
        ''' <summary>Shift pressed.</summary>
        Down
        ''' <summary>Shift pressed, for a retry after the live state found nothing.</summary>
        Forced
        ''' <summary>Shift released, for a retry after the live state found nothing.</summary>
        NotForced
        ''' <summary>Caps Lock on: letters read in capitals, other keys unshifted.</summary>
        Alphabet
    End Enum
End Namespace
