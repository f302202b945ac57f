' Records the PowerPoint file and slide that a link was last exported to, and turns that record
' into a compact JSON string and back.
Imports System.ComponentModel
Imports Newtonsoft.Json
Imports LorviLin.Common
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Extensions

Namespace ImportExcel.LorviLinLink
    <Serializable>
    <SerializedIn("Excel charts and ranges", Method.objects)>
    Public Class PowerPointExportLastDestination
        Implements IExportLastDestination

        Public ReadOnly Property FilePath As String Implements IExportLastDestination.FilePath
        Public Property SlideId As Integer

        Public Sub New(filePath As String, slideId As Integer)
            Me.FilePath = filePath
            Me.SlideId = slideId
        End Sub

        Public Function GetDestinationType() As ExportDestination Implements IExportLastDestination.GetDestinationType
            Return ExportDestination.Powerpoint
        End Function

        Public Function GetDestinationInfo() As String Implements IExportLastDestination.GetDestinationInfo
            Return JsonConvert.SerializeObject(Me, New JsonSerializerSettings With {.Formatting = Formatting.None})
        End Function

        Public Function HasSavedFilePath() As Boolean Implements IExportLastDestination.HasSavedFilePath
            ' Treats the path as saved when the last name part of the path contains a dot. For
            ' example, "C:\Decks\Report.pptx" gives true, while a name with no dot, such as
            ' "Presentation1", gives false.
            Return FilePath.ToStructuredPath.FileOrFolderName.Contains(".")
        End Function

        Public Shared Function FromString(serializedData As String) As PowerPointExportLastDestination
            ' A null or empty string yields Nothing instead of an object. Otherwise Json.NET
            ' rebuilds the object through the constructor, matching its filePath and slideId
            ' parameters to the JSON property names.
            If String.IsNullOrEmpty(serializedData) Then Return Nothing
            Return JsonConvert.DeserializeObject(Of PowerPointExportLastDestination)(serializedData)
        End Function
    End Class
End Namespace
