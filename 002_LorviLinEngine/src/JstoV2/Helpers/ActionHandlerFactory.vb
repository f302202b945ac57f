' Builds an async dispatcher from a controller object by reflecting over its public methods tagged
' with ActionHandlerAttribute. Each incoming action is routed by its Type string to one method.
' The payload is either passed as raw JSON or decoded through the action's generic DecodePayload
' into the method's only parameter type. A returned Task is awaited and its Result is unwrapped,
' so synchronous and asynchronous handlers look the same to callers.
Imports System.Reflection

Imports System.Collections.Concurrent
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.JstoV2.Model
Imports System.Linq

Namespace JstoV2.Helpers
Public Class ActionHandlerFactory
    Private Class HandlerInfo
        Public Sub New(method As MethodInfo, deserialize As Boolean)
            Me.Method = method
            Me.Deserialize = deserialize
        End Sub

        Public Property Method As MethodInfo

        Public Property Deserialize As Boolean
    End Class

    ''' <summary>
    ''' The handler table is built once per call, so two methods claiming the same action type make
    ''' ToDictionary throw here rather than at dispatch time.
    ''' </summary>
    Public Shared Function FromObject(controller As Object) As Func(Of JavaScriptActionDto, Task(Of Object))
        Dim dict = controller.GetType() _
            .GetMethods() _
            .Select(Function(m) (m, ActionHandlerAttribute.GetAttribute(m))) _
            .Where(Function(entry) entry.Item2 IsNot Nothing) _
            .ToDictionary(
                Function(entry) entry.Item2.Type,
                Function(entry) New HandlerInfo(entry.Item1, entry.Item2.Deserialize))

        Return Async Function(action)
                   Dim handler = dict.GetValueOrDefault(action.Type, Nothing)
                   If handler Is Nothing Then
                       Throw New NotSupportedException($"No handler found for action {action.Type}")
                   End If

                   ' SingleOrDefault throws if the handler has more than one parameter; no
                   ' parameter means decoded calls get an empty argument list.
                   Dim payloadParameter As ParameterInfo = handler.Method.GetParameters().SingleOrDefault()

                   ' Kept as a lambda so decoding only happens once the handler is known to exist.
                   Dim args = Function()
                                  If Not handler.Deserialize Then
                                      Return New Object() {action.JsonPayload}
                                  End If

                                  ' DecodePayload is found by name on the action's runtime type
                                  ' and closed over the parameter type, for example a parameter of
                                  ' type Foo calls DecodePayload(Of Foo)().
                                  Dim payloadDecodeMethod As MethodInfo = action.GetType().GetMethod("DecodePayload")

                                  Return If(payloadParameter Is Nothing,
                                      New Object() {},
                                      New Object() {
                                          payloadDecodeMethod.MakeGenericMethod(payloadParameter.ParameterType).Invoke(action,
                                                                                                                       New Object() {})
                                      }
                                  )
                              End Function

                   Dim ret = handler.Method.Invoke(controller, args())

                   ' Any Task return is awaited before its Result property is read; Await rethrows
                   ' a failed handler's exception here.
                   Dim retTask As Task = TryCast(ret, Task)
                   If retTask IsNot Nothing Then
                       Await retTask
                       Dim retAsObj =  retTask.GetType().GetProperty("Result").GetValue(retTask)
                       Return retAsObj
                   End If
                   Return ret
               End Function
    End Function
End Class
End Namespace
