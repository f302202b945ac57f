' Reads and writes per-source-layout target preferences through the shared MigrationOptions
' instance, keyed by full layout names.
Namespace PowerPoint.SlideConverter.Models
Public Class SerializedLayoutConversionPreferenceRepository
    Implements ILayoutConversionPreferenceRepository
    
    Public Function GetPreferedTargetLayoutFullName(sourceLayoutFullName As String) As String Implements ILayoutConversionPreferenceRepository.GetPreferedTargetLayoutFullName
        ' Returns whatever DefaultLayoutConversions.Find gives for the source name; no fallback is
        ' supplied here.
        Return MigrationOptions.GetInstance().DefaultLayoutConversions.Find(sourceLayoutFullName)
    End Function
    
    Public Sub SetPreferedTargetLayoutFullName(sourceLayoutFullName As String, targetLayoutFullName As String) Implements ILayoutConversionPreferenceRepository.SetPreferedTargetLayoutFullName
        MigrationOptions.GetInstance().ReplacePreferedConversion(sourceLayoutFullName, targetLayoutFullName)
    End Sub
End Class
End Namespace
