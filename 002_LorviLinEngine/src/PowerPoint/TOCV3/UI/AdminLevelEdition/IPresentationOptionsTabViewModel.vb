Namespace PowerPoint.TOCV3.UI.AdminLevelEdition
    ''' <summary>
    ''' A tab of the presentation options pane: its title and the key of its icon.
    ''' </summary>
    Public Interface IPresentationOptionsTabViewModel
        ReadOnly Property Header As String
        ReadOnly Property IconKey As String
    End Interface
End Namespace
