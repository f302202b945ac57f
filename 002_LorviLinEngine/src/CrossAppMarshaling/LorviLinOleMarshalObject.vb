' Runs methods exposed across processes through one wrapper. The wrapper logs each failure and
' turns a MessageException into a plain exception that carries its serialized properties. It also
' forces garbage collection after every call, whether the call succeeds or fails.
Imports System.Runtime.InteropServices
Imports LorviLin.Common
Imports LorviLin.Common.Logging


Namespace CrossAppMarshaling
    Public Class GarbageCollection
        Public Shared Sub GarbageCollect()
            GC.Collect()
            GC.WaitForPendingFinalizers()
            ' Collecting, waiting for finalizers, then collecting again also reclaims objects that
            ' become free only once their finalizers have run.
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Sub
    End Class
    Public Class LorviLinOleMarshalObject
        Inherits StandardOleMarshalObject

        Protected Shared Function InvokeExposedMethod(Of T)(func As Func(Of T)) As T
            Try
                Return func.Invoke()
            Catch ex As Exception
                Log.Error("Exception in exposed method", ex)
                Dim messageException = TryCast(ex, Exceptions.MessageException)
                If messageException IsNot Nothing Then
                    ' Only the exception message crosses to the caller, so the serialized message
                    ' properties travel as that text. Other exception types are rethrown
                    ' unchanged.
                    Throw New Exception(Exceptions.MessagePropertiesSerializer.Serialize(messageException.MessageProperties))
                End If

                Throw
            Finally
                GarbageCollection.GarbageCollect()
            End Try
        End Function

        Protected Shared Sub InvokeExposedMethod(action As Action)
            InvokeExposedMethod(Function()
                                    action.Invoke()
                                    ' The dummy 0 lets an Action reuse the Func overload's
                                    ' logging, conversion and collection.
                                    Return 0
                                End Function)
        End Sub
    End Class
End Namespace
