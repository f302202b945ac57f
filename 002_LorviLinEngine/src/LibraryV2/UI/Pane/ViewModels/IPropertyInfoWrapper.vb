' Typed get and untyped set of a property value on a given object.
Option Strict On
Option Explicit On

Namespace LibraryV2.UI.Pane.ViewModels
    Public Interface IPropertyInfoWrapper(Of T)

        Function GetValue(obj As Object) As T

        Sub SetValue(obj As Object, value As Object)

    End Interface
End Namespace
