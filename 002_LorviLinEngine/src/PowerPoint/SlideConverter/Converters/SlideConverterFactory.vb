' Creates a new SlideConverter on each call, all sharing the one MigrationOperationFactory given
' at construction and each taking the caller's workOnCopy flag.
Imports LorviLin.Engine.PowerPoint.SlideConverter.MigrationOperations

Namespace PowerPoint.SlideConverter.Converters
Public Class SlideConverterFactory
    Implements ISlideConverterFactory

    Private ReadOnly _migrationOperationFactory As MigrationOperationFactory

    Public Sub New(migrationOperationFactory As MigrationOperationFactory)
        _migrationOperationFactory = migrationOperationFactory
    End Sub

    Public Function GetSlideConverter(workOnCopy As Boolean) As SlideConverter Implements ISlideConverterFactory.GetSlideConverter
        Return New SlideConverter(_migrationOperationFactory, workOnCopy)
    End Function
End Class
End Namespace
