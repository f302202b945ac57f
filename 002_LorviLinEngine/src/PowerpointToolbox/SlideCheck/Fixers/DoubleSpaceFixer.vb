' Replaces a two-character whitespace run in a shape's text with one space. It then updates the
' other text locations in the same shape so their indices still match the shorter text. Empty text
' and out-of-range spans are rejected before any edit.
Imports System.Collections.Generic
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Common.Language

Namespace PowerpointToolbox.SlideCheck.Fixers

Friend Class DoubleSpaceFixer : Inherits TextFixer

    Private Const Whitespace As String = " "

    Public Overrides ReadOnly Property Context As String
        Get
            Return "" ' Not displayed on context panel
        End Get
    End Property

    Private ReadOnly Property _OtherLocationsInSameShape As IEnumerable(Of ILocation)
    Public Sub New(location As ITextLocation, existingLocations As IEnumerable(Of ILocation))
        MyBase.New(location)
        Me._OtherLocationsInSameShape = existingLocations
    End Sub

    Public Overrides Sub Fix()
        Dim shapeText As String = Location.ShapeLocation.Shape.TextRange.Text
        If String.IsNullOrWhiteSpace(shapeText) Then Return
        If Not IsFirstAndLastValid(Location.StartIndexInShapeText0Based, Location.LastCharIndex, shapeText) Then Return

        Dim potentialDoubleSpace As String = shapeText.Substring(Location.StartIndexInShapeText0Based, Location.Length)
        ' Only an exact two-character span made entirely of whitespace is replaced. For example,
        ' start 5 and length 2 over "  " becomes " ", the removal is reported at index 6, and
        ' later locations move back by one.
        If Location.Length = 2 AndAlso String.IsNullOrWhiteSpace(potentialDoubleSpace) Then
            Location.ShapeLocation.Shape.TextRange.SetSubText(Location.StartIndexInShapeText0Based, Location.Length, Whitespace)
            LocationUpdateRemovedCharacter(_OtherLocationsInSameShape, Location.LastCharIndex)
            ' The fixed location is shortened here directly so that it covers the single remaining
            ' space.
            Location.Length = 1
        End If
    End Sub

End Class

End Namespace
