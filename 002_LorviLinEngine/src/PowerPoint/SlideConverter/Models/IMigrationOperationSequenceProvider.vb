' Supplies a MigrationOperationSequence on request.
Imports LorviLin.Engine.PowerPoint.SlideConverter.MigrationOperations

Namespace PowerPoint.SlideConverter.Models
Public Interface IMigrationOperationSequenceProvider
    Function GetMigrationOperationSequence() As MigrationOperationSequence
End Interface
End Namespace
