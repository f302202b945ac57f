' Filters a sequence of variables in two passes: items whose IsValid is false are dropped, then
' items sharing a selector key are collapsed to one per key, with each pass logging the offending
' keys as errors.
Imports System.Runtime.CompilerServices
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Extensions

Namespace PowerPoint.TemplateWizard.TextVariables
Public Class VariableValidator(Of TSource As IVariable)

    Private ReadOnly _variables As IEnumerable(Of TSource)
    Private ReadOnly _keySelector As Func(Of TSource, String)

    Public Sub New(variables As IEnumerable(Of TSource), keySelector As Func(Of TSource, String))
        _variables = variables
        _keySelector = keySelector
    End Sub

    Public Function FilterVariables() As List(Of TSource)
        ' Invalid items are removed first, so an invalid item never counts toward a duplicate key.
        Dim uniqueValid = RemoveInvalidIds()
        Return RemoveDuplicates(uniqueValid).ToList
    End Function

    Private Function RemoveInvalidIds() As List(Of TSource)
        ' The source is enumerated twice here, so it must yield the same items on each pass.
        Dim filtered = _variables.Where(Function(tp) tp.IsValid).ToList
        Dim invalid = _variables.Where(Function(tp) Not tp.IsValid).Select(Function(tp) $"'{_keySelector.Invoke(tp)}'").ToList
        If invalid.Any Then Log.Error($"Invalid {NameOf(TSource)} Id(s): {String.Join(", ", invalid)}")
        Return filtered
    End Function

    Private Function RemoveDuplicates(variables As List(Of TSource)) As List(Of TSource)
        Dim duplicateIds = variables.GetDuplicateKeys(_keySelector)
        If duplicateIds.Any Then Log.Error($"Duplicate {NameOf(TSource)} Id(s): {String.Join(", ", duplicateIds)}")
        ' For keys A, B, A, the key A is logged as a duplicate and two items are returned.
        Return variables.DistinctBy(_keySelector).ToList
    End Function

End Class
End Namespace
