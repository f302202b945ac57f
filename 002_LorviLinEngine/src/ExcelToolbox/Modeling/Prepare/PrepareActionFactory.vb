Imports LorviLin.Engine.ExcelToolbox.Modeling.Prepare.PrepareActions

Namespace ExcelToolbox.Modeling.Prepare
    ''' <summary>The action that carries out each kind of preparation the user can choose.</summary>
    Friend NotInheritable Class PrepareActionFactory
        Private Sub New()
        End Sub

        Public Shared Function Build(type As PrepareActionType) As IPrepareAction
            Select Case type
                Case PrepareActionType.RemoveFormulas
                    Return New RemoveFormulasPrepareAction()
                Case PrepareActionType.DeleteHiddenRowsColumnsAndSheets
                    Return New DeleteHiddenRowsColumnsAndSheetsPrepareAction()
                Case PrepareActionType.RemoveAllLinks
                    Return New RemoveAllLinksPrepareAction()
                Case PrepareActionType.DeleteAllNames
                    Return New DeleteAllNamesPrepareAction()
                Case PrepareActionType.ConvertThemeColorsToFixedColors
                    Return New ConvertThemeColorsToFixedColorsPrepareAction()
                Case PrepareActionType.RemoveWatches
                    Return New RemoveWatchesPrepareAction()
                Case PrepareActionType.RemoveComments
                    Return New RemoveCommentsPrepareAction()
                Case PrepareActionType.RemoveAutocolor
                    Return New RemoveAutocolorPrepareAction()
                Case PrepareActionType.ZoomReset
                    Return New ZoomResetPrepareAction()
                Case PrepareActionType.SelectFirstCell
                    Return New SelectFirstCellPrepareAction()
                Case PrepareActionType.SelectFirstSheet
                    Return New SelectFirstSheetPrepareAction()
                Case Else
                    Throw New ComponentModel.InvalidEnumArgumentException(NameOf(type), CInt(type), GetType(PrepareActionType))
            End Select
        End Function
    End Class
End Namespace
