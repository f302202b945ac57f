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
    ''' <summary>
    ''' Ask the user, yes or no, before saving a large range
    ''' </summary>
    YesNo
    ''' <summary>
    ''' Ask the user before saving a large range, warning that it may take long
    ''' </summary>
    YesNoCheck
    ''' <summary>
    ''' The user already accepted that the formatting of a large range may be lost
    ''' </summary>
    UserConfirmedFormatLossWarning

End Enum
End Namespace
