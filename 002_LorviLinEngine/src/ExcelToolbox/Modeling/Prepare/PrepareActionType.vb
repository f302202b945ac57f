' Numbers the prepare actions, grouped by the modes that their comments name: write/read, read
' only and presentation.
Namespace ExcelToolbox.Modeling.Prepare
Public Enum PrepareActionType

    ''' <summary>
    ''' NoAction is 0 and the next four members take 1 to 4 by position, so inserting a member above
    ''' DeleteAllNames changes their integer values.
    ''' </summary>
    NoAction
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Actions in Write / Read Mode
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    RemoveFormulas
    DeleteHiddenRowsColumnsAndSheets
    RemoveAllLinks
    DeleteAllNames
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Actions in Read Only Mode
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ConvertThemeColorsToFixedColors = 6

    RemoveWatches = 10
    RemoveComments = 11

    RemoveAutocolor = 12

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Actions in Presentation Mode
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ZoomReset = 13
    SelectFirstCell = 14
    SelectFirstSheet = 15

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

End Enum
End Namespace
