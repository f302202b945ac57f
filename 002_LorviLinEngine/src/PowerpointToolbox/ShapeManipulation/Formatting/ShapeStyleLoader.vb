' Reads every file matching searchPattern in a directory, in file-name order, and turns each into
' a shape style tagged with the team flag.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.CustomShapes

Namespace PowerpointToolbox.ShapeManipulation.Formatting

Public Class ShapeStyleLoader

    ''' <summary>
    ''' Load shape styles from style folder
    ''' </summary>
    Public Function LoadFrom(directoryInfo As IO.DirectoryInfo, searchPattern As String, areTeamStyles As Boolean) As IEnumerable(Of IShapeStyle)
        Dim styles As New List(Of IShapeStyle)
        'No directory => no style
        If directoryInfo Is Nothing Then
            ' A null directory yields an empty list, not an error.
            Return styles
        End If

        ' Sorting by name makes the result order independent of file-system enumeration order.
        Dim files = directoryInfo.GetFiles(searchPattern).OrderBy(Function([file]) [file].Name)

        For Each itemFile In files
            Dim retrievedStyle = CustomShapeSerializer.CreateShapeStyleFromFile(itemFile, areTeamStyles)
            styles.Add(retrievedStyle)
        Next
        Return styles
    End Function

End Class

End Namespace
