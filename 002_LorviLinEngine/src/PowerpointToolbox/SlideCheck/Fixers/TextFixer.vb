' Base class for fixers that work on a span of text inside a shape. It holds that location and
' supplies a default focuser that draws rectangle overlays over it. It also provides shared
' helpers that keep other text locations' start and length in step after characters are removed or
' added. Subclasses supply Context and Fix.
Imports System.Collections.Generic
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Focusers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck.Fixers

Public MustInherit Class TextFixer : Implements IFixer

    Protected ReadOnly Location As ITextLocation
    Public MustOverride ReadOnly Property Context As String Implements IFixer.Context
    Public MustOverride Sub Fix() Implements IFixer.Fix
    Public Overridable ReadOnly Property Focuser As IFocuser Implements IFixer.Focuser
        Get
            Dim overlayFocuser As OverlayRectanglesFocuser = New OverlayRectanglesFocuser(Location)
            Return New Focuser(Location, {overlayFocuser})
        End Get
    End Property

    Public Sub New(location As ITextLocation)
        Me.Location = location
    End Sub

    Protected Shared Sub LocationUpdateRemovedCharacters(locations As IEnumerable(Of ILocation), removedAt As Integer, length As Integer)
        ' Each pass removes one character at the same index, because the following characters
        ' shift into that index. For example, removedAt 10 with length 3 makes three calls at 10.
        For i = 0 To length - 1
            LocationUpdateRemovedCharacter(locations, removedAt)
        Next
    End Sub

    Protected Shared Sub LocationUpdateRemovedCharacter(locations As IEnumerable(Of ILocation), removedAt As Integer)
        If locations Is Nothing Then Return

        ' OfType skips any location that is not a text location.
        For Each location As ITextLocation In locations.OfType(Of ITextLocation)
            ' For a location starting at 8 with length 3 (indices 8 to 10): a removal at 5 moves
            ' its start to 7, a removal at 9 shrinks it to length 2, and a removal at 11 leaves it
            ' unchanged.
            If location.StartIndexInShapeText0Based > removedAt Then
                location.StartIndexInShapeText0Based -= 1
            ElseIf location.StartIndexInShapeText0Based <= removedAt AndAlso location.LastCharIndex >= removedAt Then
                location.Length = location.Length - 1
            End If
        Next
    End Sub

    Protected Shared Sub LocationUpdateAddedCharacter(locations As IEnumerable(Of ILocation), addedAt As Integer)
        If locations Is Nothing Then Return

        For Each location As ITextLocation In locations.OfType(Of ITextLocation)
            ' An insertion exactly at the start shifts the location instead of growing it. For
            ' example, a location at 4 to 7 moves to start 5 for an insert at 4, and grows to
            ' length 5 for an insert at 6.
            If location.StartIndexInShapeText0Based >= addedAt Then
                location.StartIndexInShapeText0Based += 1
            ElseIf location.StartIndexInShapeText0Based < addedAt AndAlso location.LastCharIndex >= addedAt Then
                location.Length = location.Length + 1
            End If
        Next
    End Sub

    Protected Shared Function IsFirstAndLastValid(first As Integer, last As Integer, text As String) As Boolean
        ' Both indices must fall inside the text, and last must be strictly greater than first, so
        ' spans of one character are rejected.
        Return last > first AndAlso IsValid(first, text) AndAlso IsValid(last, text)
    End Function

    Private Shared Function IsValid(index As Integer, text As String) As Boolean
        Return index >= 0 AndAlso index < text.Length
    End Function

End Class

End Namespace
