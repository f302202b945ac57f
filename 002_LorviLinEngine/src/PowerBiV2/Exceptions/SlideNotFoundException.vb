Namespace PowerBiV2.Exceptions
    ''' <summary>
    ''' The slide a stored shape info names is no longer in the presentation.
    ''' </summary>
    Public Class SlideNotFoundException
        Inherits Exception
    End Class
End Namespace
