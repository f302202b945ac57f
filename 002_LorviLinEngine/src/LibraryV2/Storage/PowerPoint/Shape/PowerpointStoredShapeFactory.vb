' Builds stored shape records from live PowerPoint shapes. The public Build stamps a new GUID, the
' current Windows user and the current UTC time, and the private overload adds the shape and slide
' IDs, the shape name, its searchable text and a thumbnail from the injected creator. Text is
' gathered recursively: groups visit each member, tables visit each cell row by row, and other
' shapes use Text. Pieces are joined with a newline, which is left out when either side is blank.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.Publish.Thumbnail
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Slide
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.Tools.Extensions

Namespace LibraryV2.Storage.PowerPoint.Shape
Friend Class PowerpointStoredShapeFactory
    Private ReadOnly Property ThumbnailCreator As IThumbnailCreator

    Friend Sub New(thumbnailCreator As IThumbnailCreator)
        Me.ThumbnailCreator = thumbnailCreator
    End Sub

    Public Function Build(slide As Microsoft.Office.Interop.PowerPoint.Slide, shape As Microsoft.Office.Interop.PowerPoint.Shape) As IPowerpointStoredShape
        Dim id = System.Guid.NewGuid.ToString
        Dim creator = Environment.UserName
        ' Same instant as DateTime.UtcNow; stored items carry UTC times.
        Dim lastModificationDate = DateTime.Now.ToUniversalTime
        Return Build(slide, shape, id, creator, lastModificationDate)
    End Function

    Private Function Build(slide As Microsoft.Office.Interop.PowerPoint.Slide, shape As Microsoft.Office.Interop.PowerPoint.Shape, id As String, creator As String, lastModificationDate As Date) As IPowerpointStoredShape
        ' A second GUID becomes the thumbnail file name, so it never equals the item id generated
        ' by the public Build.
        Return New PowerpointStoredShape(shape.Id, slide.SlideID, id, shape.Name, GetSearchableContent(shape),
                                         creator, lastModificationDate, System.Guid.NewGuid.ToString, ThumbnailCreator.CreateThumbnail(shape),
                                         new StoredContent.Tags(New Tag() {}))
    End Function

    Private Shared Function GetSearchableContent(shape As Microsoft.Office.Interop.PowerPoint.Shape) As String
        ' Any exception while reading text gives an empty string, so a shape whose text cannot be
        ' read is still stored, just without searchable content.
        Try
            Return GetAllContainedText(shape)
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Unlike GetSearchableContent this has no catch, so exceptions from Text or from a table reach
    ''' the caller.
    ''' </summary>
    Public Shared Function GetAllContainedText(shape As Microsoft.Office.Interop.PowerPoint.Shape) As String
        Select Case shape.Type
            Case MsoShapeType.msoGroup
                Return GetSearchableContentFromGroup(shape)

            Case MsoShapeType.msoTable
                Return GetSearchableContentFromTable(shape)
        End Select

        Return Text(shape)
    End Function

    Private Shared Function GetSearchableContentFromGroup(shape As Microsoft.Office.Interop.PowerPoint.Shape) As String
        Dim result As String = ""
        For Each sh As Microsoft.Office.Interop.PowerPoint.Shape In shape.GroupItems
            ' Going through GetSearchableContent means one failing member adds only an empty
            ' string, and nested groups are walked recursively.
            result = ConcatenateContent(result, GetSearchableContent(sh))
        Next
        Return result
    End Function

    Private Shared Function ConcatenateContent(leftPart As String, rightPart As String) As String
        Dim bothAreNotEmpty = Not String.IsNullOrWhiteSpace(leftPart) AndAlso Not String.IsNullOrWhiteSpace(rightPart)
        ' Example: "A" and "B" give "A" + newline + "B"; "" and "B" give "B"; "A" and "  " give "A
        ' ", because whitespace still counts as blank for the separator but is kept.
        leftPart &= CType(IIf(bothAreNotEmpty, Environment.NewLine, String.Empty), String) & rightPart
        Return leftPart
    End Function

    Private Shared Function GetSearchableContentFromTable(shape As Microsoft.Office.Interop.PowerPoint.Shape) As String
        Dim result As String = String.Empty
        With shape.Table
            For Each row As Row In .Rows
                For Each cell As Cell In row.Cells
                    ' Cells are read with Text directly, so a single unreadable cell throws out of
                    ' the whole table, and via GetSearchableContent the table then contributes no
                    ' text at all.
                    result = ConcatenateContent(result, Text(cell.Shape))
                Next
            Next
        End With
        Return result
    End Function
End Class
End Namespace
