' Holds two shared lists of migration operation types: four types flagged as always executed, and
' a twelve-entry sequence that gives the order in which operation types are arranged.
Imports LorviLin.Engine.PowerPoint.Paragraph
Imports LorviLin.Engine.PowerPoint.ReferencePicker

Namespace PowerPoint.SlideConverter.MigrationOperations
Friend Module Actions
    Public ReadOnly OperationsAlwaysExecuted() As OperationType = {
        OperationType.BindingColorToTheme,
        OperationType.SlideCopier,
        OperationType.LayoutConversion,
        OperationType.TocRefresher
        }

    ''' <summary>
    ''' Each of the four always-executed types also appears here, so this list alone fixes their
    ''' position relative to the optional operations.
    ''' </summary>
    Public ReadOnly OperationsExecutingOrder As List(Of OperationType) = New List(Of OperationType) From {
        OperationType.FooterDeleter,
        OperationType.BindingColorToTheme,
        OperationType.ColorFreezer,
        OperationType.SlideCopierNoToc,
        OperationType.SlideCopier,
        OperationType.LayoutConversion,
        OperationType.TocRefresher,
        OperationType.FontConverter,
        OperationType.PlaceholderFiller,
        OperationType.FooterInserter,
        OperationType.MarginConversion,
        OperationType.ParagraphStyleConversion
        }

End Module
End Namespace
