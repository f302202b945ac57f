' Runs callbacks on the engine's main-thread dispatcher and serves as the base for the COM object
' wrappers. EnsureComObjectIsStillValid runs a probe call there and turns any failure into
' LorvilinInvalidComObjectException, logging only the first failure per instance.
Imports System
Imports System.Threading.Tasks

Namespace PowerPoint.SlideCheck.Adapters.PotentiallyInvalidComObject
	Friend Class OfficeDispatcher
		Private _comObjectBroke As Boolean

		Protected Shared Sub Dispatch(callback As Action)
			Engine.Instance.MainThreadDispatcher.Invoke(callback)
		End Sub

		Protected Shared Function Dispatch(Of TResult)(callback As Func(Of TResult)) As TResult
			Return Engine.Instance.MainThreadDispatcher.Invoke(Of TResult)(callback)
		End Function

		Protected Sub EnsureComObjectIsStillValid(callToComObject As Action)
			Try
				Dispatch(callToComObject)
			Catch ex As Exception
				' The flag is never reset, so later failures on the same wrapper still throw but
				' are not logged again.
				If Not _comObjectBroke Then
					_comObjectBroke = True

					LorviLin.Common.Logging.Log.Error("Failed to access a member or invoke a method on a Com object", ex)
				End If
				Throw New LorvilinInvalidComObjectException(ex)
			End Try
		End Sub

		Protected Shared Async Function DispatchAsync(callback As Func(Of Task)) As Task
			Await Engine.Instance.MainThreadDispatcher.InvokeAsync(callback)
		End Function
	End Class
End Namespace
