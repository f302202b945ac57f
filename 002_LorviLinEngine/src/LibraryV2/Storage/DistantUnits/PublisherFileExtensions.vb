Namespace LibraryV2.Storage.DistantUnits
    ''' <summary>
    ''' The library file extensions the publishers write (their ArchiveExtension constants), and
    ''' the one of the host application's publisher.
    ''' </summary>
    Friend Class PublisherFileExtensions
        Public Const PowerPoint As String = ".pptlib"
        Public Const PowerPointSuggestions As String = ".pptsugglib"
        Public Const Excel As String = ".xllib"
        Public Const Word As String = ".wdlib"
        Public Const CrossApplication As String = ".lib"
        Public Const JsonFile As String = ".jsonlib"

        Public Shared ReadOnly All As String() = {PowerPoint, PowerPointSuggestions, Excel, Word, CrossApplication, JsonFile}

        Public Shared Function GetCurrentApplicationDefaultPublisherExtension() As String
            If Engine.IsExcel Then Return Excel
            If Engine.IsWord Then Return Word
            Return PowerPoint
        End Function
    End Class
End Namespace
