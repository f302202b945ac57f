' Adapts a reflected property to the integer-typed IPropertyInfoWrapper contract, so callers can
' read and write it without handling PropertyInfo themselves.
Imports System.Reflection

Namespace LibraryV2.UI.Pane.ViewModels
Public Class IntegerPropertyInfoWrapper
    Implements IPropertyInfoWrapper(Of Integer)
    Private ReadOnly _propertyInfo As PropertyInfo

    Public Sub New(propertyInfo As PropertyInfo)
        _propertyInfo = propertyInfo
    End Sub

    Public Function GetValue(obj As Object) As Integer Implements IPropertyInfoWrapper(Of Integer).GetValue
        ' CInt converts the boxed result, so a null becomes 0 and a value that cannot convert to
        ' Integer throws.
        Return CInt(_propertyInfo.GetValue(obj))
    End Function

    Public Sub SetValue(obj As Object, value As Object) Implements IPropertyInfoWrapper(Of Integer).SetValue
        _propertyInfo.SetValue(obj, value)
    End Sub
End Class
End Namespace
