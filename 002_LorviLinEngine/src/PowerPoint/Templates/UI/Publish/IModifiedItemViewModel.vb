Namespace PowerPoint.Templates.UI.Publish
    ''' <summary>
    ''' One line of the list of items about to be published; each kind of item has its own view
    ''' model and data template.
    ''' </summary>
    Public Interface IModifiedItemViewModel
    End Interface
End Namespace
