' Contract that lists all ranges as WordRangeWrapper values, with preparation and restore steps
' around computations.
Option Explicit On
Option Strict On
Option Infer Off

Namespace WordToolbox.SmartCheck
Public Interface IContentProvider

  Function GetAllRanges() As List(Of WordRangeWrapper)
  
  Sub PrepareDocForComputations()

  Sub RestoreDocAfterComputations()

End Interface

End Namespace
