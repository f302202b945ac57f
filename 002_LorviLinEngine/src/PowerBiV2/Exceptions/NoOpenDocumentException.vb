Namespace PowerBiV2.Exceptions
    ''' <summary>
    ''' Word has no open document to capture into.
    ''' </summary>
    Public Class NoOpenDocumentException
        Inherits Exception
    End Class
End Namespace
