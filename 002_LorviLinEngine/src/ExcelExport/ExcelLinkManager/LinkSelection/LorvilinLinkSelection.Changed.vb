Namespace ExcelExport.ExcelLinkManager.LinkSelection
    Partial Public Class LorvilinLinkSelection

        ''' <summary>
        ''' The selection of the presentation's window is watched only while someone listens: the
        ''' first handler hooks PowerPoint's selection change, the last one removed unhooks it.
        ''' </summary>
        Public Custom Event Changed As ILorvilinLinkSelection.ChangedEventHandler Implements ILorvilinLinkSelection.Changed
            AddHandler(value As ILorvilinLinkSelection.ChangedEventHandler)
                If _eventHandlers.Count = 0 Then AddHandler _application.WindowSelectionChange, AddressOf UpdateSelection
                _eventHandlers.Add(value)
            End AddHandler
            RemoveHandler(value As ILorvilinLinkSelection.ChangedEventHandler)
                If Not _eventHandlers.Remove(value) Then Return
                If _eventHandlers.Count = 0 Then RemoveHandler _application.WindowSelectionChange, AddressOf UpdateSelection
            End RemoveHandler
            RaiseEvent(linkSelectionInformation As LinkSelectionInformation)
                For Each handler In _eventHandlers.ToList()
                    handler.Invoke(linkSelectionInformation)
                Next
            End RaiseEvent
        End Event
    End Class
End Namespace
