Namespace Tools.Extensions
Public Module PptTagsExtension

    ''' <summary>
    ''' Checks if the tag exists
    ''' </summary>
    ''' <param name="tags">tags</param>
    ''' <param name="tagName">tag name</param>
    ''' <returns>True if tags contains tagName, False otherwise</returns>
    <Runtime.CompilerServices.Extension()>
    Public Function HasTag(tags As Microsoft.Office.Interop.PowerPoint.Tags, tagName As String) As Boolean
        ' Tags are indexed from 1 to Count. An empty collection skips the loop and returns False.
        For i As Int32 = 1 To tags.Count
            ' Names match ordinally and ignore case.
            If String.Compare(tags.Name(i), tagName, StringComparison.OrdinalIgnoreCase) = 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Converts Tags to Enumerable
    ''' </summary>
    ''' <param name="tags">tags</param>
    ''' <returns>Enumerable of key/values</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Iterator Function ToEnumerable(tags As Microsoft.Office.Interop.PowerPoint.Tags) As IEnumerable(Of (String, String))
        ' This yields name and value pairs in index order, using the same 1-based indexing.
        For i As Int32 = 1 To tags.Count
            Yield (tags.Name(i), tags.Value(i))
        Next i
    End Function

End Module
End Namespace
