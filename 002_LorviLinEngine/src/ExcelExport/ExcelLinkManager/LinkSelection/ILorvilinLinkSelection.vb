Namespace ExcelExport.ExcelLinkManager.LinkSelection
Public Interface ILorvilinLinkSelection

    ''' <summary>
    ''' Only declares the handler delegate type and has no members to implement.
    ''' </summary>
    Delegate Sub ChangedEventHandler(linkSelectionInformation As LinkSelectionInformation)

End Interface
End Namespace
