Namespace ExcelToolbox.Undo.RangeUndo
''' <summary>
''' Controls when the user is asked to confirm a range. None never asks.
''' </summary>
Public Enum UserRangeConfirmation

    ''' <summary>
    ''' Do not ask user
    ''' </summary>
    None
    ''' <summary>
    ''' In case of the range large, this value tries to resize if there is emply area under
    ''' </summary>
    IfLarge
    ''' <summary>
    ''' Speccial for macro too large
    ''' </summary>
    IfOverflowException

End Enum
End Namespace
