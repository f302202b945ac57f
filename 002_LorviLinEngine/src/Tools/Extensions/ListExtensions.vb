' Reorders and splits generic lists. One extension moves an item one place up or down, clamped at
' the ends; another lazily yields consecutive fixed-size slices.
Imports System.Runtime.CompilerServices
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.Templates.Repositories

Namespace Tools.Extensions
Public Module ListExtensions

    <Extension()>
    Public Sub ShiftItemOnce(Of TItem)(list As List(Of TItem), item As TItem, shiftDirection As ShiftDirection)
        Dim currentIndex As Int32 = list.IndexOf(item)
        Dim newIndex As Int32

        Select Case shiftDirection
            Case ShiftDirection.Up
                newIndex = Math.Max(0, currentIndex - 1)
            Case ShiftDirection.Down
                newIndex = Math.Min(list.Count - 1, currentIndex + 1)
            Case Else
                Log.Error($"Wrong value for {NameOf(shiftDirection)}", Nothing)
                Return
        End Select

        ' The move is a remove followed by an insert at the clamped index, so shifting the last
        ' item Down leaves the list unchanged. An absent item gives index -1, so either direction
        ' inserts it at position 0.
        list.Remove(item)
        list.Insert(newIndex, item)
    End Sub

    ''' <summary>
    ''' Splits a list into a new list of sublists of specified size
    ''' </summary>
    ''' <typeparam name="T">list elements type</typeparam>
    ''' <param name="list">list</param>
    ''' <param name="subListSize">sublist size</param>
    ''' <returns>New list of sublists</returns>
    <Extension>
    Public Iterator Function Split(Of T)(ByVal list As List(Of T), ByVal subListSize As Integer) As IEnumerable(Of List(Of T))

        Dim i As Integer = 0
        While i < list.Count
            ' The final slice is shorter when the count isn't a multiple of the size; 5 items with
            ' size 2 yield [0,1], [2,3], [4].
            Yield list.GetRange(i, Math.Min(subListSize, list.Count - i))
            i += subListSize
        End While
    End Function

End Module
End Namespace
