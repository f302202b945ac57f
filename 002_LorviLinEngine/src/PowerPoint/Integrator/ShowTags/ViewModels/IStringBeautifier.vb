Namespace PowerPoint.Integrator.ShowTags.ViewModels
    ''' <summary>A tag value as it is easiest to read.</summary>
    Public Interface IStringBeautifier
        Function Beautify() As String
    End Interface
End Namespace
