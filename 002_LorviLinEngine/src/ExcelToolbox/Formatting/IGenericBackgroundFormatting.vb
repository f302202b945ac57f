' Declares an untyped background format with an already-applied check and an apply method.
Namespace ExcelToolbox.Formatting
Public Interface IGenericBackgroundFormatting

    Function IsAlreadyAppliedTo(obj As Object) As Boolean
    Sub Apply(obj As Object)

End Interface
End Namespace
