Imports LorviLin.Common.Logging

Namespace Tools.Extensions
Public Module EnumExtensions

    ''' <summary>
    ''' Sets the value to the member named by the text (case ignored) when there is one; otherwise
    ''' the value stays as it was and the text is logged. No text leaves the value as it was.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub SetEnumValueIfValid(Of T As Structure)(ByRef value As T, rawValue As String)
        If String.IsNullOrEmpty(rawValue) Then Return
        Dim parsed As T
        If [Enum].TryParse(rawValue.Trim(), True, parsed) AndAlso [Enum].IsDefined(GetType(T), parsed) Then
            value = parsed
        Else
            Log.Error($"{rawValue} is not a value of {GetType(T).Name}")
        End If
    End Sub

End Module
End Namespace
