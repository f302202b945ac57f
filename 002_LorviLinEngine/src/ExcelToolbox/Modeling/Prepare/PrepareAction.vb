Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Namespace ExcelToolbox.Modeling.Prepare
''' <summary>
''' A prepare action on one kind of Excel object (workbook, sheet, window, range...): the
''' object handed to Prepare is cast to that kind.
''' </summary>
Friend MustInherit Class PrepareAction(Of T)
    Implements IPrepareAction

    ''' <summary>Whether the action works on the selected ranges only.</summary>
    Friend MustOverride ReadOnly Property CheckRange As Boolean Implements IPrepareAction.CheckRange
    Friend MustOverride ReadOnly Property Description As String Implements IPrepareAction.Description

    Public Sub Prepare(obj As Object, Optional status As IStatusDisplay = Nothing) Implements IPrepareAction.Prepare
        If status IsNot Nothing Then status.Details = Description
        Prepare(CType(obj, T))
    End Sub

    Protected MustOverride Sub Prepare(obj As T)

End Class
End Namespace
