' Records the Word document that a link was last exported to, and turns that record into a compact
' JSON string and back. Unlike the PowerPoint variant, it keeps no slide.
Imports System.ComponentModel
Imports Newtonsoft.Json
Imports LorviLin.Common
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Extensions

Namespace ImportExcel.LorviLinLink
    <Serializable>
    <SerializedIn("Excel charts and ranges", Method.objects)>
    Public Class WordExportLastDestination
        Implements IExportLastDestination

        Public ReadOnly Property FilePath As String Implements IExportLastDestination.FilePath

        Public Sub New(filePath As String)
            Me.FilePath = filePath
        End Sub

        Public Function GetDestinationType() As ExportDestination Implements IExportLastDestination.GetDestinationType
            Return ExportDestination.Word
        End Function

        Public Function GetDestinationInfo() As String Implements IExportLastDestination.GetDestinationInfo
            Return JsonConvert.SerializeObject(Me, New JsonSerializerSettings With {.Formatting = Formatting.None})
        End Function

        Public Function HasSavedFilePath() As Boolean Implements IExportLastDestination.HasSavedFilePath
            ' Counts as saved only when the last name part of the path contains a dot, such as
            ' "Report.docx". A name with no dot returns false.
            Return FilePath.ToStructuredPath.FileOrFolderName.Contains(".")
        End Function

        Public Shared Function FromString(serializedData As String) As WordExportLastDestination
            ' Null or empty input gives Nothing. Otherwise Json.NET fills the read-only FilePath
            ' through the constructor's filePath parameter.
            If String.IsNullOrEmpty(serializedData) Then Return Nothing
            Return JsonConvert.DeserializeObject(Of WordExportLastDestination)(serializedData)
        End Function
    End Class
End Namespace
