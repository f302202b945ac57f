' Attribute that marks a method as the handler for one action type string, and records whether the
' handler's payload should be decoded before the call.
Imports System.Reflection

Namespace JstoV2.Helpers
<AttributeUsage(AttributeTargets.Method)>
Public Class ActionHandlerAttribute
    Inherits Attribute

    Public ReadOnly Property Type As String
    Public ReadOnly Property Deserialize As Boolean

    Public Sub New(type As String, Optional deserialize As Boolean = True)
        Me.Type = type
        Me.Deserialize = deserialize
    End Sub

    ''' <summary>
    ''' Returns Nothing when the method has no ActionHandlerAttribute.
    ''' </summary>
    Public Shared Function GetAttribute(m As MethodInfo) As ActionHandlerAttribute
        Return Attribute.GetCustomAttribute(m, GetType(ActionHandlerAttribute))
    End Function
End Class
End Namespace
