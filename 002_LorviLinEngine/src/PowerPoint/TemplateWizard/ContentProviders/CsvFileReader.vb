Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports LorviLin.Common.Logging

Namespace PowerPoint.TemplateWizard.ContentProviders
    Public Class CsvFileReader
        Implements ICsvFileReader

        Private _valuesFromCsvFile As List(Of ItemMembersValueByName)
        Private _filePath As String
        Private ReadOnly _delimiter As String

        Public Sub New(delimiter As String)
            _delimiter = delimiter
            _filePath = String.Empty
        End Sub

        Public Function GetValuesFromCsvFile(filePath As String) As List(Of ItemMembersValueByName) Implements ICsvFileReader.GetValuesFromCsvFile
            ' Only the path is compared, so a changed file at the same path is not read again.
            If _filePath <> filePath Then
                _filePath = filePath
                _valuesFromCsvFile = TryReadCsvFile()
            End If

            Return _valuesFromCsvFile
        End Function

        Private Function TryReadCsvFile() As List(Of ItemMembersValueByName)
            Try
                Return ReadCsvFile()
            Catch ex As Exception
                ' Callers only ever see a TemplateWizardException carrying the original message.
                Throw New TemplateWizardException(ex.Message)
            End Try
        End Function

        Private Function ReadCsvFile() As List(Of ItemMembersValueByName)
            Dim items As New List(Of ItemMembersValueByName)

            ' Lines starting with "#" are skipped, and quoted fields may contain the delimiter.
            Using csvParser As New TextFieldParser(_filePath) With {
                .CommentTokens = {"#"},
                .HasFieldsEnclosedInQuotes = True
            }
                csvParser.SetDelimiters({_delimiter})

                ' The first line gives the column names. For an empty file no rows are read and an
                ' empty list is returned.
                Dim columnNames = csvParser.ReadFields()

                While Not csvParser.EndOfData
                    ' A malformed line comes back as Nothing, and AddItem skips it.
                    Dim fields = TryParseRow(csvParser)
                    AddItem(items, fields, columnNames)
                End While
            End Using

            Return items
        End Function

        Private Shared Function TryParseRow(csvParser As TextFieldParser) As String()
            Dim fields As String() = Nothing

            Try
                fields = csvParser.ReadFields()
            Catch e As MalformedLineException
                Log.Error("Template Wizard: error in CSV file: line " & e.Message & " is invalid. Skipping")
            End Try

            Return fields
        End Function

        Private Sub AddItem(items As List(Of ItemMembersValueByName), fields As String(), columnNames As String())
            If fields Is Nothing Then
                Return
            End If

            ' Rows whose field count differs from the header are logged and dropped.
            If fields.Count <> columnNames.Count Then
                Log.Error("Template Wizard: error in CSV file: fields " & String.Join(_delimiter, fields) & " do not have same number of items than " & String.Join(_delimiter, columnNames) & ". Skipping")
                Return
            End If

            ' For columns "Name;Size" and row "A;10" this gives {Name: "A", Size: "10"}. Duplicate
            ' column names make ToDictionary throw.
            Dim item = Enumerable.Range(0, columnNames.Count).ToDictionary(Function(i) columnNames(i), Function(i) fields(i))
            items.Add(New ItemMembersValueByName(item))
        End Sub
    End Class
End Namespace
