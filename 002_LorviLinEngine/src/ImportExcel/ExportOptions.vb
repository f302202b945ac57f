' Holds three Boolean export switches and is marked serializable. The empty constructor leaves
' each switch False, and the other constructor sets all three at once.
Imports LorviLin.Common.Attributes

Namespace ImportExcel
<Serializable, SerializedIn("UserSettings", Method.Default, "")>
Public Class ExportOptions
    Public Property ResizeBeforeExport As Boolean

    Public Property PreserveHiddenCells As Boolean
    Public Property PreserveWidth As Boolean
    Public Sub New()

    End Sub

    Public Sub New(resizeBeforeExport As Boolean, preserveHiddenCells As Boolean, preserveWidth As Boolean)
        Me.ResizeBeforeExport = resizeBeforeExport
        Me.PreserveHiddenCells = preserveHiddenCells
        Me.PreserveWidth = preserveWidth
    End Sub
End Class
End Namespace
