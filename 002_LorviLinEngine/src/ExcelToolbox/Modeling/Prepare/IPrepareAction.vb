' Declares one prepare step with a description, a CheckRange flag, and a Prepare method that takes
' an untyped object and an optional status display.
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Namespace ExcelToolbox.Modeling.Prepare
Public Interface IPrepareAction

    ReadOnly Property CheckRange As Boolean
    ReadOnly Property Description As String

    Sub Prepare(obj As Object, Optional status As IStatusDisplay = Nothing)

End Interface
End Namespace
