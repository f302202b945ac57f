' Declares an indicator with a show precondition check, a show method, and a hide method that
' returns a Boolean.
Namespace ImportExcel.DirtyIndicator
Public Interface IExcelIndicator

    Sub AssertCanShow()
    Sub Show()
    Function Hide() As Boolean

End Interface
End Namespace
