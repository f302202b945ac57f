Imports System.ComponentModel
Imports System.Globalization
Imports LorviLin.Engine.PowerPoint.Translator

Namespace Settings
    ''' <summary>
    ''' The name of a translator language as the settings show it: the language's own name from
    ''' its code (the Description of the member), or the member's name for a code no culture has.
    ''' </summary>
    Public NotInheritable Class LanguagesConverter
        Private Sub New()
        End Sub

        Public Shared Function ConvertToMessage(language As Languages) As String
            Dim field = GetType(Languages).GetField(language.ToString())
            Dim code = CType(Attribute.GetCustomAttribute(field, GetType(DescriptionAttribute)), DescriptionAttribute)?.Description
            Try
                Return CultureInfo.GetCultureInfo(code).DisplayName
            Catch ex As Exception
                Return language.ToString()
            End Try
        End Function
    End Class
End Namespace
