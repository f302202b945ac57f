' Formats option descriptions by putting a sample decimal into the {0} placeholder of a label. The
' number is rendered with a given culture, or with the current culture through the single-argument
' overloads.
Imports System.Globalization

Namespace PowerPoint.TOCV3.UI.Options.Helpers
Public Class OptionDescriptionHelper
    ''' <summary>
    ''' Rendered with format "0.0", so 1.5 gives "1.5" under en-US and "1,5" under fr-FR.
    ''' </summary>
    Private Const ExampleDecimalNumber As Single = 1.5
    ''' <summary>
    ''' Rendered with format "0.00", which keeps both digits, so 0.51 gives "0.51" or "0,51"
    ''' depending on the culture.
    ''' </summary>
    Private Const ExampleDecimalNumberBetweenZeroAndOne As Single = 0.51

    Public Shared Function GenerateDescriptionWithDecimalNumber(label As String) As String
        Return GenerateDescriptionWithDecimalNumber(label, CultureInfo.CurrentCulture)
    End Function

    Public Shared Function GenerateDescriptionWithDecimalNumber(label As String, cultureInfo As CultureInfo) As String
        ' String.Format throws FormatException if the label refers to any index above {0}, because
        ' only one argument is supplied.
        Return String.Format(label, ExampleDecimalNumber.ToString("0.0", cultureInfo))
    End Function

    Public Shared Function GenerateDescriptionWithDecimalNumberBetweenZeroAndOne(label As String) As String
        Return GenerateDescriptionWithDecimalNumberBetweenZeroAndOne(label, CultureInfo.CurrentCulture)
    End Function

    Public Shared Function GenerateDescriptionWithDecimalNumberBetweenZeroAndOne(label As String, cultureInfo As CultureInfo) As String
        Return String.Format(label, ExampleDecimalNumberBetweenZeroAndOne.ToString("0.00", cultureInfo))
    End Function
End Class
End Namespace
