' Records which shape-library item a PowerPoint shape came from, along with its name, last editor,
' edition time and stored location, by writing these as shape tags and reading them back. Save
' writes the tags, GetInformation rebuilds an instance from them, ClearEditionInformation removes
' them, and ExistsOnShape and HasBeenInsertedFromLibrary test for them. The tag key strings are
' the only link between these methods, so each key must stay identical everywhere it appears.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerpointToolbox.ShapeLibrary
<Serializable>
<Common.Attributes.SerializedIn("PowerPoint shape Tags", Common.Attributes.Method.SerializationOrDeserialization, "")>
Public Class ShapeEditionInfo
    Friend ItemName As String

    Friend EditionDate As DateTime
    Friend LastEditor As String

    Friend LocationInLibV2 As String

    Friend Id As String

    Friend Sub New(id As String, editionDate As DateTime, name As String, editor As String, locationInLibV2 As String)
        Me.Id = id
        ItemName = name
        Me.EditionDate = editionDate
        LastEditor = editor
        Me.LocationInLibV2 = locationInLibV2
    End Sub

    ''' <summary>
    ''' Used by GetInformation, which then fills the fields one tag at a time.
    ''' </summary>
    Private Sub New()
    End Sub

    Friend Sub Save(shape As Shape)
        ' The edition date is stored as its tick count, so it round-trips exactly through a string
        ' tag.
        shape.Tags.Add("LORVILINSHAPELIBITEMID", Id)
        shape.Tags.Add("LorviLinShapeLibItemEditionDate", EditionDate.Ticks.ToString())
        shape.Tags.Add("LorviLinShapeLibItemLastCreator", LastEditor)
        shape.Tags.Add("LorviLinShapeLibItemName", ItemName)
        shape.Tags.Add("LorviLinStoredShapeLocation", LocationInLibV2)
    End Sub

    ''' <summary>
    ''' Only the date and creator tags are tested, so a shape that has those two but no ID tag still
    ''' counts; any exception from the tag lookup is reported as False.
    ''' </summary>
    Friend Shared Function ExistsOnShape(shape As Shape) As Boolean
        Try
            Return TagKeys.ShapesTags.IsFoundOnShape(shape, "LorviLinShapeLibItemEditionDate") AndAlso
                   TagKeys.ShapesTags.IsFoundOnShape(shape, "LorviLinShapeLibItemLastCreator")
        Catch
            Return False
        End Try
    End Function

    Friend Shared Sub ClearEditionInformation(shape As Shape)
        With shape.Tags
            .Delete("LORVILINSHAPELIBITEMID")
            .Delete("LorviLinShapeLibItemEditionDate")
            .Delete("LorviLinShapeLibItemLastCreator")
            .Delete("LorviLinShapeLibItemName")
            .Delete("LorviLinStoredShapeLocation")
        End With
    End Sub

    ''' <summary>
    ''' Returns Nothing instead of throwing when any tag read or the tick conversion fails; the
    ''' location tag is optional and stays Nothing when absent.
    ''' </summary>
    Public Shared Function GetInformation(shape As Shape) As ShapeEditionInfo
        Dim shi As New ShapeEditionInfo
        Try
            With shape.Tags
                shi.Id = .Item("LORVILINSHAPELIBITEMID")
                ' Only the ticks are stored, not the kind, so the value is always read back as UTC
                ' whatever kind it had when saved.
                shi.EditionDate = New DateTime(Convert.ToInt64(.Item("LorviLinShapeLibItemEditionDate")), DateTimeKind.Utc)
                shi.LastEditor = .Item("LorviLinShapeLibItemLastCreator")
                shi.ItemName = .Item("LorviLinShapeLibItemName")
                If TagKeys.ShapesTags.IsFoundOnShape(shape, "LorviLinStoredShapeLocation") Then
                    shi.LocationInLibV2 = .Item("LorviLinStoredShapeLocation")
                End If
            End With
        Catch
            shi = Nothing
        End Try

        Return shi
    End Function

    ''' <summary>
    ''' Tests only the ID tag, unlike ExistsOnShape, which tests the date and creator tags.
    ''' </summary>
    Friend Shared Function HasBeenInsertedFromLibrary(sh As Shape) As Boolean
        Return TagKeys.ShapesTags.IsFoundOnShape(sh, "LORVILINSHAPELIBITEMID")
    End Function
End Class
End Namespace
