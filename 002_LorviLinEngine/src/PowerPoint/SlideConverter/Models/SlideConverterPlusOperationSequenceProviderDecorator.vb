' Wraps another sequence provider and adjusts its result: the font converter is removed, and the
' placeholder filler, margin conversion and paragraph style conversion are appended.
Imports System.Linq
Imports LorviLin.Engine.PowerPoint.SlideConverter.MigrationOperations

Namespace PowerPoint.SlideConverter.Models
Public Class SlideConverterPlusOperationSequenceProviderDecorator
    Implements IMigrationOperationSequenceProvider
    Private ReadOnly _migrationOperationSequenceProvider As IMigrationOperationSequenceProvider
    
    Public Sub New(migrationOperationSequenceProvider As IMigrationOperationSequenceProvider)
        _migrationOperationSequenceProvider = migrationOperationSequenceProvider
    End Sub
    
    Public Function GetMigrationOperationSequence() As MigrationOperationSequence Implements IMigrationOperationSequenceProvider.GetMigrationOperationSequence
        Dim migrationOperationSequence As MigrationOperationSequence = _migrationOperationSequenceProvider.GetMigrationOperationSequence()
        ' The appended types come after everything the inner provider ordered, and Except also
        ' removes duplicate entries from the inner sequence.
        Return New MigrationOperationSequence(migrationOperationSequence.Value.Except({OperationType.FontConverter}).Concat({OperationType.PlaceholderFiller, OperationType.MarginConversion, OperationType.ParagraphStyleConversion}).ToList)
    End Function
End Class
End Namespace
