Namespace ExcelToolbox.Modeling.SmartTrack
''' <summary>
''' Written as [Nothing] in brackets because Nothing is a Visual Basic keyword.
''' </summary>
Public Enum RefreshScenario

    ''' <summary>
    ''' Already up to date, don't do anything
    ''' </summary>
    [Nothing]

    ''' <summary>
    ''' New reference, need to navigate
    ''' </summary>
    Node

    ''' <summary>
    ''' Refresh only tree
    ''' </summary>
    Tree

End Enum
End Namespace
