Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck.Fixers
    ''' <summary>
    ''' Mends the spacing around one punctuation mark: the location holds the spaces before the mark
    ''' and the mark, the options say what to do before and after it. The other warnings' locations
    ''' in the shape follow the characters added or removed.
    ''' </summary>
    Friend Class PunctuationSpaceFixer
        Inherits TextFixer

        Private ReadOnly _otherLocationsInSameShape As IEnumerable(Of ILocation)
        Private ReadOnly _before As PunctuationSpaceFixerOption
        Private ReadOnly _after As PunctuationSpaceFixerOption

        Public Sub New(location As ITextLocation, otherLocationsInSameShape As IEnumerable(Of ILocation),
                       before As PunctuationSpaceFixerOption, after As PunctuationSpaceFixerOption)
            MyBase.New(location)
            _otherLocationsInSameShape = otherLocationsInSameShape
            _before = before
            _after = after
        End Sub

        Public Overrides ReadOnly Property Context As String
            Get
                Return "" ' Not displayed on context panel
            End Get
        End Property

        Public Overrides Sub Fix()
            Dim textRange = Location.ShapeLocation.Shape.TextRange
            Dim others = _otherLocationsInSameShape.Where(Function(other) other IsNot Location).ToList()
            Dim start = Location.StartIndexInShapeText0Based
            Dim mark = Location.Text.Substring(Location.Text.Length - 1)
            Dim spacesBefore = Location.Length - 1
            Dim markIndex = start + spacesBefore

            Dim spaceAfter = SpaceOf(_after)
            If spaceAfter <> "" Then
                textRange.SetSubText(markIndex, 1, mark & spaceAfter)
                LocationUpdateAddedCharacter(others, markIndex + 1)
            End If

            If _before = PunctuationSpaceFixerOption.RemoveSpaces Then
                textRange.SetSubText(start, spacesBefore, "")
                LocationUpdateRemovedCharacters(others, start, spacesBefore)
                Location.Length = 1
            Else
                Dim spaceBefore = SpaceOf(_before)
                If spaceBefore <> "" Then
                    textRange.SetSubText(markIndex, 1, spaceBefore & mark)
                    LocationUpdateAddedCharacter(others, markIndex)
                    Location.Length += 1
                End If
            End If
        End Sub

        Private Shared Function SpaceOf(spaceOption As PunctuationSpaceFixerOption) As String
            Select Case spaceOption
                Case PunctuationSpaceFixerOption.AddNonBreakingSpace
                    Return ChrW(&HA0)
                Case PunctuationSpaceFixerOption.AddStandardSpace
                    Return " "
                Case Else
                    Return ""
            End Select
        End Function
    End Class
End Namespace
