' Converts between an option's list of selected choices and the single value a combo box shows.
' Converting forward gives the first choice's name, and converting back wraps a value into a
' one-element list.
Imports System.Globalization
Imports System.Windows.Data

Namespace WordToolbox.Template
    Public Class AFUSelectedChoicesCBConvertor
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type,
                                parameter As Object, culture As CultureInfo) As Object _
                Implements IValueConverter.Convert
            Dim list = DirectCast(value, List(Of AutoFillChoice))
            ' An empty list gives Nothing, so the combo box shows no selection. When several
            ' choices are selected, only the first one is shown.
            Return If(list.Any(), list.FirstOrDefault().Name, Nothing)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type,
                                    parameter As Object, culture As CultureInfo) As Object _
                Implements IValueConverter.ConvertBack
            Dim retour = New List(Of AutoFillChoice)()
            If value IsNot Nothing Then
                ' The rebuilt choice carries only the Name taken from ToString. Its other members
                ' keep their defaults.
                retour.Add(New AutoFillChoice With {.Name = value.ToString()})
            End If
            Return retour
        End Function

    End Class
End Namespace
