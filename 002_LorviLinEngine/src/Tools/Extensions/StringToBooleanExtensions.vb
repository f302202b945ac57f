Imports System.Runtime.CompilerServices

Namespace Tools.Extensions
    ''' <summary>
    ''' Extensions for <see cref="String"/> values stored as text, such as tags.
    ''' </summary>
    Public Module StringToBooleanExtensions

        ''' <summary>
        ''' True for the text "True" (any case, spaces aside); False for anything else, empty included.
        ''' </summary>
        <Extension>
        Public Function ToBoolean(text As String) As Boolean
            Dim result As Boolean
            Return Boolean.TryParse(text?.Trim(), result) AndAlso result
        End Function

    End Module
End Namespace
