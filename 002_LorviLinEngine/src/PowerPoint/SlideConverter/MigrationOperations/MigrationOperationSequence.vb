Imports System.Collections.Generic
Imports System.Linq

Namespace PowerPoint.SlideConverter.MigrationOperations
    ''' <summary>
    ''' Holds its own copy of the types, so later changes to the source collection do not alter the
    ''' sequence.
    ''' </summary>
    Public Class MigrationOperationSequence

        Public Sub New(value As IEnumerable(Of OperationType))
            Me.Value = value.ToList()
        End Sub

        Public ReadOnly Property Value As List(Of OperationType)
    End Class
End Namespace
