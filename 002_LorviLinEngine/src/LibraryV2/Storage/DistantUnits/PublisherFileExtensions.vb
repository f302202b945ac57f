Namespace LibraryV2.Storage.DistantUnits
    ''' <summary>
    ''' The library file extension the publisher of the host application writes.
    ''' </summary>
    Friend Class PublisherFileExtensions
        Public Shared Function GetCurrentApplicationDefaultPublisherExtension() As String
            If Engine.IsExcel Then Return Publish.ExcelPublisher.ExcelPublisher.ArchiveExtension
            If Engine.IsWord Then Return Publish.WordPublisher.WordPublisher.ArchiveExtension
            Return Publish.PowerPointPublisher.PowerPointPublisher.ArchiveExtension
        End Function
    End Class
End Namespace
