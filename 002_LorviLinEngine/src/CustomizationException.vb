''' <summary>
''' Exception carrying only a message, for customization failures.
''' </summary>
Public Class CustomizationException
    Inherits Exception


    Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
