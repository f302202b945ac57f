Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Tools.LorviLinTheme.Windows
    ''' <summary>
    ''' The foreground of a text element from its font weight and whether it is enabled: the
    ''' Foreground setter of DisabledStyle when disabled, of NormalStyle at NormalFontWeight, of
    ''' FadedStyle when lighter and of UnimportantStyle when heavier.
    ''' </summary>
    Public Class FontWeightToColorStyleConverter
        Implements IMultiValueConverter

        Public Property NormalFontWeight As FontWeight = FontWeights.Normal
        Public Property NormalStyle As Style
        Public Property DisabledStyle As Style
        Public Property FadedStyle As Style
        Public Property UnimportantStyle As Style

        ''' <param name="values">The font weight, then IsEnabled.</param>
        Public Function Convert(values As Object(), targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
            Dim weight = If(TypeOf values(0) Is FontWeight, DirectCast(values(0), FontWeight), NormalFontWeight)
            Dim style As Style
            If values.Length > 1 AndAlso TypeOf values(1) Is Boolean AndAlso Not CBool(values(1)) Then
                style = DisabledStyle
            ElseIf weight = NormalFontWeight Then
                style = NormalStyle
            ElseIf weight < NormalFontWeight Then
                style = FadedStyle
            Else
                style = UnimportantStyle
            End If
            Dim foreground = style?.Setters.OfType(Of Setter)().FirstOrDefault(Function(setter) setter.Property.Name = "Foreground")
            Return If(foreground Is Nothing, DependencyProperty.UnsetValue, foreground.Value)
        End Function

        Public Function ConvertBack(value As Object, targetTypes As Type(), parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function
    End Class
End Namespace
