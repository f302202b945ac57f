Imports System.Globalization
Imports System.Windows.Data
Imports LorviLin.Engine.Tools.UI.WPF.Converters

Namespace Tools.UI.WPF
    ''' <summary>
    ''' A width less the room a tree item's expander takes (TreeViewWidthCsts, from the theme), so
    ''' that a text bound to its container's width stays inside it.
    ''' </summary>
    Public Class SpacetoSubstract
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Return Math.Max(0.0, CDbl(value) - TreeViewWidthCsts.Expander - TreeViewWidthCsts.ExpanderLeftMargin)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function
    End Class
End Namespace
