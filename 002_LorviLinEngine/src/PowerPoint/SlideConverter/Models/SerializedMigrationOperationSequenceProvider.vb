' Builds the ordered list of migration operations from slide-converter options. Each option
' switches certain operation types on, and the always-executed operations are added. The result is
' sorted by the fixed execution order. Options are read through a delegate on every call, which
' the parameterless constructor points at the current user settings.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports LorviLin.Engine.Config
Imports LorviLin.Engine.PowerPoint.SlideConverter.MigrationOperations

Namespace PowerPoint.SlideConverter.Models
Public Class SerializedMigrationOperationSequenceProvider
    Implements IMigrationOperationSequenceProvider
    Private ReadOnly _retrieveSlideConverterOptions As Func(Of SlideConverterOptions)
    
    Public Sub New()
        MyClass.New(Function() LocalSettings.UserSettings.Instance.SlideConverterOptions)
    End Sub
    
    ''' <summary>
    ''' Lets callers supply options directly instead of reading user settings.
    ''' </summary>
    Public Sub New(retrieveSlideConverterOptions As Func(Of SlideConverterOptions))
        _retrieveSlideConverterOptions = retrieveSlideConverterOptions
    End Sub
    
    Public Function GetMigrationOperationSequence() As MigrationOperationSequence Implements IMigrationOperationSequenceProvider.GetMigrationOperationSequence
        Dim operationTypesWithSelection As Dictionary(Of OperationType, Boolean) = RetrieveOperationTypesWithSelection()
        ' Union also drops duplicates, so an always-executed type that is also selected appears
        ' once.
        Dim operationTypes As IEnumerable(Of OperationType) = (From op As KeyValuePair(Of OperationType, Boolean) In operationTypesWithSelection
                                                               Where op.Value
                                                               Select op.Key).Union(Actions.OperationsAlwaysExecuted)
        ' Sorting by index in OperationsExecutingOrder imposes the fixed run order regardless of
        ' dictionary order.
        Dim orderedOperationTypes As OperationType() = (From op As OperationType In operationTypes
                                                        Order By Actions.OperationsExecutingOrder.IndexOf(op)).ToArray
        Dim migrationOperationSequence = New MigrationOperationSequence(orderedOperationTypes.ToList)
        Return migrationOperationSequence
    End Function
    
    Private Function RetrieveOperationTypesWithSelection() As Dictionary(Of OperationType, Boolean)
        Dim result = New Dictionary(Of OperationType, Boolean)
        Dim slideConverterOptions As SlideConverterOptions = _retrieveSlideConverterOptions.Invoke
        result.Add(OperationType.FooterInserter, slideConverterOptions.ResetFooters)
        ' The color freezer works inversely: it runs when theme colors are not to be converted.
        ' Example: ResetFooters True, ConvertThemeColors True and ConvertFont False select only
        ' the footer inserter and deleter.
        result.Add(OperationType.ColorFreezer, Not slideConverterOptions.ConvertThemeColors)
        result.Add(OperationType.FooterDeleter, slideConverterOptions.ResetFooters)
        result.Add(OperationType.FontConverter, slideConverterOptions.ConvertFont)
        Return result
    End Function
End Class
End Namespace
