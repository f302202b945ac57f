' Flags leftover placeholder text made of the letters x, y and z in any case, such as "xxx" or "XX
' YY", in a shape's text. Check runs the compiled regex over the text and drops two-letter hits
' that fail the filters. Each remaining capture becomes an EmptyPlaceholderWarning, which goes
' into both the returned list and WarningList.
Imports System.Text.RegularExpressions
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings

Namespace PowerpointToolbox.SlideCheck.Checkers

    Partial Friend Class EmptyPlaceholderChecker
        Inherits TextChecker
        Implements IChecker(Of IShapeLocation)

        Public ReadOnly Property Name As String = "EmptyPlaceholderChecker" _
            Implements IChecker(Of IShapeLocation).Name

        Private Const RegexOptions As RegexOptions = Text.RegularExpressions.RegexOptions.IgnoreCase _
                                                     Or Text.RegularExpressions.RegexOptions.ExplicitCapture _
                                                     Or Text.RegularExpressions.RegexOptions.Compiled

        Private Const ErrorCaptureName As String = "Error"
        ''' <summary>
        ''' Needs at least two letters drawn from x, y and z; IgnoreCase lets capitals match too.
        ''' </summary>
        Private Const SimplePlaceholder As String = "[xyz]{2,}"

        ''' <summary>
        ''' Single spaces may join runs, so "xx yy zz" gives one capture of length 8.
        ''' </summary>
        Private Shared ReadOnly ErrorPattern As String = $"{SimplePlaceholder}( {SimplePlaceholder})*"

        Private Shared ReadOnly EmptyPlaceholderRegex As Regex =
                New Regex($"(?<{ErrorCaptureName}>{ErrorPattern})+", RegexOptions)

        Public Function Check(shape As IShapeLocation) As IEnumerable(Of IWarning(Of ILocation)) _
            Implements IChecker(Of IShapeLocation).Check

            Dim warnings = New List(Of IWarning(Of ILocation))()

            Dim shapeText As String = shape.Shape.TextRange?.Text

            If shapeText Is Nothing Then
                Return warnings
            End If

            For Each capture As Capture In GetCaptures(shapeText)
                Dim location As TextLocation = New TextLocation(shape, capture.Index, capture.Length)

                ' A two-letter hit is kept only when both letters are equal ignoring case and the
                ' location counts as a word. So "xy" is skipped, and "XX" is skipped unless
                ' IsAWord holds. Hits of three letters or more are never filtered here.
                If OnlyTwoDifferentChars(location.Text) OrElse OnlyTwoCharsWithinAWord(location) Then
                    Continue For
                End If

                Dim warning As EmptyPlaceholderWarning = New EmptyPlaceholderWarning(location, GetContext(location, True))
                warnings.Add(warning)
                WarningList.Add(warning)

            Next
            Return warnings
        End Function

        Private Shared Function OnlyTwoCharsWithinAWord(textLocation As ITextLocation) As Boolean
            Return textLocation.Length = 2 AndAlso Not textLocation.IsAWord
        End Function

        Private Shared Function OnlyTwoDifferentChars(match As String) As Boolean
            Return match.Length = 2 AndAlso match(0).ToString().ToUpper() <> match(1).ToString().ToUpper()
        End Function

        Private Shared Function GetCaptures(text As String) As IEnumerable(Of Capture)
            ' Only the first capture of the Error group in each match is used. Its index and
            ' length are positions in the whole shape text.
            Return EmptyPlaceholderRegex.Matches(text).Cast(Of Match)().Select(Function(m) m.Groups(ErrorCaptureName).Captures(0))
        End Function
    End Class
End Namespace
