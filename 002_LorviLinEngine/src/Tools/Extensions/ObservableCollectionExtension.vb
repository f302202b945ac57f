' Extension methods for ObservableCollection that reorder or bulk-change items in place through
' Move, Add and Remove, so observers get per-item change notifications. SortBy and the
' neighbour-step Move both work by shifting items with the collection's index-based Move.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices

Namespace Tools.Extensions
Public Module ObservableCollectionExtension
''' <summary>
''' Sort Observable Collection
''' </summary>
 <Extension>
    Public Sub SortBy(Of T, TKey As IComparable)(collection As ObservableCollection(Of T), keySelector As Func(Of T, TKey))

        ' Builds a sorted copy with LINQ's stable ordering, then moves each item into slot i. For
        ' example, [c,a,b] becomes [a,c,b] at i=0, then [a,b,c] at i=1.
        Dim sortedList As List(Of T) = (From item In collection Order By keySelector(item)).ToList()
        For i As Integer = 0 To sortedList.Count - 1
            Dim index As Integer = collection.IndexOf(sortedList(i))
            collection.Move(index, i)
        Next
    End Sub

    <Extension>
    Public Function Move(Of T)(collection As ObservableCollection(Of T), item As T, towardsEnd As Boolean, Optional throwIfMovingBeforeFirstOrAfterLastPosition As Boolean = True) As Boolean
        ' IndexOf returns -1 when the item is absent.
        Dim oldIdx As Integer = collection.IndexOf(item)
        If (oldIdx = -1) Then
            Throw New ArgumentException("item")
        End If

        ' With the flag off, edge positions return False instead of throwing.
        If Not towardsEnd AndAlso oldIdx = 0 Then
            If Not throwIfMovingBeforeFirstOrAfterLastPosition Then
                Return False
            Else
                Throw New InvalidOperationException(String.Format("{0} is already at the first position", "item"))
            End If
        End If

        If towardsEnd AndAlso oldIdx = collection.Count - 1 Then
            If Not throwIfMovingBeforeFirstOrAfterLastPosition Then
                Return False
            Else
                Throw New InvalidOperationException(String.Format("{0} is already at the last position", "item"))
            End If
        End If

        ' Steps one slot toward the chosen end, so an item at index 3 moving toward the end lands
        ' at 4.
        Dim newIdx As Integer = oldIdx + (If(towardsEnd, 1, -1))
        collection.Move(oldIdx, newIdx)
        Return True
    End Function

    <Extension>
    Public Sub AddRange(Of T)(collection As ObservableCollection(Of T), enumerable As IEnumerable(Of T))
        If enumerable Is Nothing Then
            Throw New ArgumentNullException("enumerable")
        End If

        ' Each Add raises its own change notification.
        For Each item In enumerable
            collection.Add(item)
        Next
    End Sub

    <Extension>
    Public Sub RemoveRange(Of T)(collection As ObservableCollection(Of T), enumerable As IEnumerable(Of T))
        If enumerable Is Nothing Then
            Throw New ArgumentNullException("enumerable")
        End If

        If collection Is Nothing Then
            Throw New ArgumentNullException("collection")
        End If

        For Each item In enumerable
            ' Remove drops only the first equal occurrence, and items not found are skipped.
            collection.Remove(item)
        Next
    End Sub

End Module
End Namespace
