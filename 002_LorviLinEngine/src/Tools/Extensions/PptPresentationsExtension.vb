Namespace Tools.Extensions
Public Module PptPresentationsExtension

    ''' <summary>
    ''' Tells whether the target presentation is already opened or not
    ''' </summary>
    ''' <param name="presentations">Opened presentations</param>
    ''' <param name="presentationFullName">Target presentation full name</param>
    ''' <returns>True if opened, False otherwise</returns>
    <Runtime.CompilerServices.Extension()>
    Public Function IsOpen(presentations As Microsoft.Office.Interop.PowerPoint.Presentations, presentationFullName As String) As Boolean
        ' The match ignores case under the current culture, so paths differing only in letter case
        ' count as open.
        For Each p As Microsoft.Office.Interop.PowerPoint.Presentation In presentations
            If String.Equals(p.FullName, presentationFullName, StringComparison.CurrentCultureIgnoreCase) Then Return True
        Next p
        Return False
    End Function

    ''' <summary>
    ''' Get opened presentation from its full name
    ''' </summary>
    ''' <param name="presentations">Opened presentations</param>
    ''' <param name="presentationFullName">Target presentation full name</param>
    ''' <returns>Presentation if found, Exception otherwise</returns>
    <Runtime.CompilerServices.Extension()>
    Public Function GetPresentation(presentations As Microsoft.Office.Interop.PowerPoint.Presentations, presentationFullName As String) As Microsoft.Office.Interop.PowerPoint.Presentation
        For Each p As Microsoft.Office.Interop.PowerPoint.Presentation In presentations
            ' This match is exact and case-sensitive, unlike IsOpen, so IsOpen can be True while
            ' this loop finds nothing.
            If p.FullName = presentationFullName Then Return p
        Next p
        ' If no full name matches exactly, the lookup is left to Presentations.Item with the same
        ' string.
        Return presentations.Item(presentationFullName)
    End Function

    ''' <summary>
    ''' Closes a all the presentations
    ''' </summary>
    ''' <param name="presentations">presentations collection</param>
    <Runtime.CompilerServices.Extension()>
    Public Sub CloseAll(presentations As Microsoft.Office.Interop.PowerPoint.Presentations)
        ' A Nothing collection is a no-op.
        If presentations Is Nothing Then Return
        For Each presentation As Microsoft.Office.Interop.PowerPoint.Presentation In presentations
            ' This placeholder lets the warning still name something if reading Name itself
            ' throws.
            Dim presentationName = "unreadable name"
            ' A presentation that fails to close is logged and skipped, so the remaining ones are
            ' still attempted.
            Try
                presentationName = presentation.Name
                presentation.CloseAndRelease
            Catch e As Exception
                LorviLin.Common.Logging.Log.Warning($"Could not close '{presentationName}'", e)
            End Try
        Next
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function ToList(presentations As Microsoft.Office.Interop.PowerPoint.Presentations) As IList(Of Microsoft.Office.Interop.PowerPoint.Presentation)
        ' ToList copies the items into a new list, so the result does not follow later changes to
        ' the live collection.
        Return AsEnumerable(presentations).ToList
    End Function
    
    ''' <summary>
    ''' Converts Presentations to IEnumerable
    ''' </summary>
    ''' <param name="presentations">presentations collection</param>
    ''' <returns>A corresponding IEnumerable</returns>
    <Runtime.CompilerServices.Extension()>
    Public Iterator Function AsEnumerable(presentations As Microsoft.Office.Interop.PowerPoint.Presentations) As IEnumerable(Of Microsoft.Office.Interop.PowerPoint.Presentation)
        ' This wraps the non-generic COM collection so LINQ operators can be applied.
        For Each presentation As Microsoft.Office.Interop.PowerPoint.Presentation In presentations
            Yield presentation
        Next presentation
    End Function

End Module
End Namespace
