Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports LorviLin.Engine.Tools

Namespace PowerBiV2.Service.Word
    ''' <summary>
    ''' Makes what an action changes in the document one undo step, named after the Power BI link.
    ''' </summary>
    Public Class UndoService
        Implements IUndoService

        Private Const UndoRecordName As String = "Power BI"

        Public Sub WrapAction(action As Action) Implements IUndoService.WrapAction
            ToolsWord.CustomRecordWrapper(UndoRecordName, action)
        End Sub

        Public Function WrapAction(Of TReturn)(action As Func(Of TReturn)) As TReturn Implements IUndoService.WrapAction
            Dim result As TReturn
            ToolsWord.CustomRecordWrapper(UndoRecordName, Sub() result = action())
            Return result
        End Function
    End Class
End Namespace
