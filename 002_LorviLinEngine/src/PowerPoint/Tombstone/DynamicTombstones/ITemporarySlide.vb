' Runs a callback against a temporary slide and shape and returns its result, in synchronous and
' asynchronous forms.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Tombstone.DynamicTombstones
    Public Interface ITemporarySlide
        Function InvokeOnTemporarySlide(Of T)(callback As Func(Of Slide, Shape, T)) As T
        Function InvokeOnTemporarySlideAsync(Of T)(callback As Func(Of Slide, Shape, Task(Of T))) As Task(Of T)
    End Interface

End Namespace
