Imports System.Xml.Linq
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace PowerPoint.Integrator.ShowTags.ViewModels
    ''' <summary>
    ''' Tags often hold JSON or XML on one line: such a value is shown indented, any other value
    ''' as it is.
    ''' </summary>
    Public NotInheritable Class StringBeautifierFactory
        Private Sub New()
        End Sub

        Public Shared Function Build(value As String) As IStringBeautifier
            Dim trimmed = If(value, String.Empty).Trim()
            If trimmed.StartsWith("{") OrElse trimmed.StartsWith("[") Then
                Try
                    Return New FixedBeautifier(JToken.Parse(trimmed).ToString(Formatting.Indented))
                Catch ex As JsonReaderException
                End Try
            ElseIf trimmed.StartsWith("<") Then
                Try
                    Return New FixedBeautifier(XDocument.Parse(trimmed).ToString())
                Catch ex As Xml.XmlException
                End Try
            End If
            Return New FixedBeautifier(value)
        End Function

        Private Class FixedBeautifier
            Implements IStringBeautifier

            Private ReadOnly _text As String

            Public Sub New(text As String)
                _text = text
            End Sub

            Public Function Beautify() As String Implements IStringBeautifier.Beautify
                Return _text
            End Function
        End Class
    End Class
End Namespace
