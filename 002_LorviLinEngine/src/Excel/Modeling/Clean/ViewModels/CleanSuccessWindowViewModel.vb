' Supplies the texts and figures shown after a successful clean, all read from one CleanResult.
' OldSize and NewSize read the nullable values directly, so the size figures are meant to be shown
' only when IsSizeReductionComputable is true. The three counts come from CleanResult.GetScore for
' the delete-names, remove-styles and crop actions, and they feed pluralized messages.
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Excel.Modeling.Clean.Action
Imports LorviLin.Engine.Excel.Modeling.Clean.Data

Namespace Excel.Modeling.Clean.ViewModels
    Public Class CleanSuccessWindowViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _cleanResult As CleanResult

        Public ReadOnly Property IsSizeReductionRelevant As Boolean
            Get
                ' A size reduction is only meaningful for file formats that the clean manager
                ' supports natively.
                Return CleanWorkbookManager.FileFormatIsNativelySupportedForCleanOperations(_cleanResult.OriginalWorkbookFileFormat)
            End Get
        End Property

        Public ReadOnly Property IsSizeReductionComputable As Boolean
            Get
                ' This also needs both sizes and a non-zero old size, because SizeReduction
                ' divides by the old size.
                Return IsSizeReductionRelevant AndAlso _cleanResult.NewSize.HasValue AndAlso _cleanResult.OldSize.HasValue AndAlso _cleanResult.OldSize.Value > 0
            End Get
        End Property

        Public ReadOnly Property SizeReduction As Double
            Get
                ' This is the fraction of space saved: an old size of 1000 and a new size of 750
                ' give 1 - 0.75 = 0.25.
                Return 1.0 - CDbl(NewSize) / CDbl(OldSize)
            End Get
        End Property

        Public ReadOnly Property OldSize As UInteger
            Get
                ' Value throws InvalidOperationException when the size is Nothing, as it is after
                ' a failed run.
                Return _cleanResult.OldSize.Value
            End Get
        End Property

        Public ReadOnly Property NewSize As UInteger
            Get
                Return _cleanResult.NewSize.Value
            End Get
        End Property

        ''' <summary>
        ''' This is 0 when name deletion was not part of the run.
        ''' </summary>
        Private ReadOnly Property NumberOfRemovedNames As Integer
            Get
                Return _cleanResult.GetScore(Of DeleteCorruptedNamesCleanAction)()
            End Get
        End Property

        Private ReadOnly Property NumberOfRemovedStyles As Integer
            Get
                Return _cleanResult.GetScore(Of RemoveUnusedStylesCleanAction)()
            End Get
        End Property

        Private ReadOnly Property NumberOfCroppedCells As Integer
            Get
                Return _cleanResult.GetScore(Of CropCleanAction)()
            End Get
        End Property

        Public ReadOnly Property RemovedNamesText As String
            Get
                Return Messages.Pluralize(NumberOfRemovedNames, Messages.CleanSuccessWindow.NameDeletedSingular, Messages.CleanSuccessWindow.NamesDeletedPlural, NumberOfRemovedNames)
            End Get
        End Property

        Public ReadOnly Property RemovedStylesText As String
            Get
                Return Messages.Pluralize(NumberOfRemovedStyles, Messages.CleanSuccessWindow.StylesDeletedSingular, Messages.CleanSuccessWindow.StylesDeletedPlural, NumberOfRemovedStyles)
            End Get
        End Property

        Public ReadOnly Property CropText As String
            Get
                Return Messages.Pluralize(NumberOfCroppedCells, Messages.CleanSuccessWindow.CellsDeletedSingular, Messages.CleanSuccessWindow.CellsDeletedPlural, NumberOfCroppedCells)
            End Get
        End Property

        Public Sub New(cleanResult As CleanResult)
            Me._cleanResult = cleanResult
        End Sub
    End Class
End Namespace
