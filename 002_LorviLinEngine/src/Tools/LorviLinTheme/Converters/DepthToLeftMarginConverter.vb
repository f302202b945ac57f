' Computes a left indent for a tree depth by summing per-level widths supplied as the binding
' parameter.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq
Imports System.Windows.Data

Namespace Tools.LorviLinTheme.Converters
<System.Windows.Data.ValueConversion(GetType(System.Int32), GetType(System.Int32))>
Public Class DepthToLeftMarginConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim depth = CInt(value)

        ' The parameter must be an ArrayList; elements that are not DictionaryEntry are dropped,
        ' and keys are ignored.
        Dim entries As IList(Of DictionaryEntry) = CType(parameter, ArrayList).OfType(Of DictionaryEntry).ToList
        ' Sums the first depth+1 values, e.g. values 10, 20, 5 at depth 1 give 30. A depth past
        ' the end sums all values, and a depth of -1 or less gives 0.
        Dim margin = entries.[Select](Function(kvp) CInt(kvp.Value)).Take(depth + 1).Sum

        Return margin
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New Exception
    End Function
End Class
End Namespace
