Imports System.Text.RegularExpressions

Namespace LibraryV2.UI.Pane.ViewModels
    ''' <summary>
    ''' Orders items by name as a reader would: case is ignored and runs of digits compare as
    ''' numbers, so "Slide 2" comes before "Slide 10".
    ''' </summary>
    Public Module ItemSorter
        Private ReadOnly Chunks As New Regex("\d+|\D+")

        Public Function SortItemsAlphanumerically(Of T As ISortableItem)(items As List(Of T)) As List(Of T)
            Return items.OrderBy(Function(item) If(item.Name, ""), Comparer(Of String).Create(AddressOf CompareAlphanumerically)).ToList
        End Function

        Friend Function CompareAlphanumerically(x As String, y As String) As Integer
            Dim xChunks = Chunks.Matches(x).Cast(Of Match).Select(Function(m) m.Value).ToList
            Dim yChunks = Chunks.Matches(y).Cast(Of Match).Select(Function(m) m.Value).ToList
            For i = 0 To Math.Min(xChunks.Count, yChunks.Count) - 1
                Dim result As Integer
                If Char.IsDigit(xChunks(i)(0)) AndAlso Char.IsDigit(yChunks(i)(0)) Then
                    result = Decimal.Parse(xChunks(i)).CompareTo(Decimal.Parse(yChunks(i)))
                Else
                    result = String.Compare(xChunks(i), yChunks(i), StringComparison.CurrentCultureIgnoreCase)
                End If
                If result <> 0 Then Return result
            Next
            Return xChunks.Count.CompareTo(yChunks.Count)
        End Function
    End Module
End Namespace
