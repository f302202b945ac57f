Namespace PowerBiV2.Model
    ''' <summary>
    ''' Where a captured visual stands in the document, as the host's shape wrapper reports it and
    ''' the web component sends it back (JSON).
    ''' </summary>
    Public MustInherit Class ShapeInfo
    End Class
End Namespace
