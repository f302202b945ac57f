Namespace PowerPoint.ConversionTools
    ''' <summary>
    ''' A tab of the conversion tools pane (layouts, colours): its title and the key of its icon.
    ''' </summary>
    Public Interface IConversionToolsViewModel
        ReadOnly Property Header As String
        ReadOnly Property IconKey As String
    End Interface
End Namespace
