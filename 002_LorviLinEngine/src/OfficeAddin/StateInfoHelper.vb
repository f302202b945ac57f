Imports System.Reflection

Namespace OfficeAddin
    ''' <summary>
    ''' The ribbon's state objects hold one Boolean per control group (enabled or not); this sets
    ''' them all at once.
    ''' </summary>
    Public NotInheritable Class StateInfoHelper
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Sets every public, writable Boolean instance property of stateInfo to value. Other
        ''' properties are left as they are; Nothing does nothing.
        ''' </summary>
        Public Shared Sub SetStateInfoBooleanProperties(Of T)(stateInfo As T, value As Boolean)
            If stateInfo Is Nothing Then Return
            For Each prop In stateInfo.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                If prop.PropertyType = GetType(Boolean) AndAlso prop.CanWrite AndAlso prop.GetIndexParameters().Length = 0 Then
                    prop.SetValue(stateInfo, value)
                End If
            Next
        End Sub
    End Class
End Namespace
