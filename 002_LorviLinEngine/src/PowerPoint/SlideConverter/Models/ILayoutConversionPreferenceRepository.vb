' Stores a preferred target layout full name for each source layout full name, read and written as
' string pairs.
Namespace PowerPoint.SlideConverter.Models
Public Interface ILayoutConversionPreferenceRepository
    Function GetPreferedTargetLayoutFullName(sourceLayoutFullName As String) As String
    Sub SetPreferedTargetLayoutFullName(sourceLayoutFullName As String, targetLayoutFullName As String)
End Interface
End Namespace
