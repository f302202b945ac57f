Imports MSPPT = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.SlideConverter.UI.Source.ViewModels
    ''' <summary>
    ''' Keeps the list of destination presentations in step with PowerPoint while the pane is
    ''' shown: an opened or new presentation is added, a closed one removed, a saved one rebuilt.
    ''' </summary>
    Partial Public Class SlideConverterPaneViewModel

        Private _isUpdating As Boolean

        Private Sub StartUpdating()
            If _isUpdating Then Return
            _isUpdating = True
            AddHandler _application.PresentationOpen, AddressOf OnPresentationOpened
            AddHandler _application.AfterNewPresentation, AddressOf OnPresentationOpened
            AddHandler _application.PresentationClose, AddressOf TryRemoveViewModel
            AddHandler _application.PresentationSave, AddressOf TryUpdateViewModel
            AddHandler Presentations.CollectionChanged, AddressOf UpdatePresentationProperties
        End Sub

        ''' <summary>Stops following PowerPoint, when the pane is closed.</summary>
        Public Sub StopUpdating()
            If Not _isUpdating Then Return
            _isUpdating = False
            RemoveHandler _application.PresentationOpen, AddressOf OnPresentationOpened
            RemoveHandler _application.AfterNewPresentation, AddressOf OnPresentationOpened
            RemoveHandler _application.PresentationClose, AddressOf TryRemoveViewModel
            RemoveHandler _application.PresentationSave, AddressOf TryUpdateViewModel
            RemoveHandler Presentations.CollectionChanged, AddressOf UpdatePresentationProperties
        End Sub

        Private Sub OnPresentationOpened(presentation As MSPPT.Presentation)
            If presentation IsNot _sourcePresentation Then TryAddViewModel(presentation)
        End Sub
    End Class
End Namespace
