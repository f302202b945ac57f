Namespace ExcelExport.ExcelLinkManager.LinkSelection
Public Interface ILorvilinLinkSelection

    Delegate Sub ChangedEventHandler(linkSelectionInformation As LinkSelectionInformation)

    ''' <summary>
    ''' Raised when a single link of the presentation is selected, or was selected before.
    ''' </summary>
    Event Changed As ChangedEventHandler

End Interface
End Namespace
