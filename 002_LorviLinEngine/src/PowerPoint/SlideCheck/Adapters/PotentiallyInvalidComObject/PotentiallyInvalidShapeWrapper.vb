' Holds a PowerPoint shape and, on each read, probes its Application property on the main thread
' so that an unreachable shape throws LorvilinInvalidComObjectException.
Imports System
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools

Namespace PowerPoint.SlideCheck.Adapters.PotentiallyInvalidComObject
	Friend Class PotentiallyInvalidShapeWrapper
		Inherits OfficeDispatcher

		Private _shape As Shape
		Protected Property Shape As Shape
			Get
				EnsureComObjectIsStillValid(Sub()
												Dim app As Object = _shape.Application
											End Sub)
				Return _shape
			End Get
			Set
				' The shape held so far is passed to ToolsPpt.NaR before being replaced.
				ToolsPpt.NaR(_shape)
				_shape = Value
			End Set
		End Property

		Protected Sub New(shape As Shape)
			_shape = shape
		End Sub
	End Class
End Namespace
