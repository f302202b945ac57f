Imports LorviLin.Common.Json

Namespace Jsto
''' <summary> DTO representing an action called in JS. </summary>
Public Class JavaScriptActionDto

    ''' <summary> Gets or sets the type of the action. </summary>
    Public Property Type As String

    ''' <summary>
    ''' Gets or sets the payload of the action. The actual type depends on the action type.
    ''' </summary>
    Public Property Payload As String

End Class
End Namespace
