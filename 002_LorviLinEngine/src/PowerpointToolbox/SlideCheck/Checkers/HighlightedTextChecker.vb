' Flags highlighted text in one shape, giving one warning per stretch of adjacent highlighted
' runs. Check resets the per-shape state and then walks the shape's text runs in order. Each
' highlighted run either starts a new warning or replaces the warning it directly follows with a
' longer one. Every warning is kept both in the per-call list that Check returns and in the
' inherited WarningList, and a merge removes the old warning from both lists.
#Region " Imports "

Imports System.Linq
Imports System.Collections.Generic
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters

#End Region


Namespace PowerpointToolbox.SlideCheck.Checkers

    Friend Class HighlightedTextChecker
        Inherits TextChecker
        Implements IChecker(Of IShapeLocation)

#Region " Attributes "
        Public ReadOnly Property Name As String = "HighlightedTextChecker" Implements IChecker(Of IShapeLocation).Name
        ''' <summary>
        ''' Set by Check before any warning is built; both GetWarning overloads read it, so they
        ''' only make sense during a Check call.
        ''' </summary>
        Private _shape As IShapeLocation
#End Region
#Region " Properties "
        Private _warnings As List(Of IWarning(Of ITextLocation))
#End Region
#Region " Methods "
        Public Function Check(ByVal shape As IShapeLocation) As IEnumerable(Of IWarning(Of ILocation)) Implements IChecker(Of IShapeLocation).Check
            _shape = shape
            _warnings = New List(Of IWarning(Of ITextLocation))

            Dim shapeRuns As IList(Of IRunAdapter) = shape.Shape.TextRange?.Runs

            ' A shape without a text range yields an empty result instead of an error.
            If shapeRuns Is Nothing Then Return _warnings

            For Each shapeRun As IRunAdapter In shapeRuns

                If Not shapeRun.Highlighted Then Continue For

                AddWarning(shapeRun)

            Next

            Return _warnings

        End Function

        Private Sub AddWarning(run As IRunAdapter)

            Dim continuousWarning As IWarning(Of ITextLocation) = GetContiguousWarning(run)
            Dim warning As IWarning(Of ITextLocation)

            If continuousWarning IsNot Nothing Then
                warning = ExpandPreviousWarning(run, continuousWarning)
            Else
                warning = GetWarning(run)
            End If

            _warnings.Add(warning)
            WarningList.Add(warning)

        End Sub

        Private Function ExpandPreviousWarning(run As IRunAdapter, continuousWarning As IWarning(Of ITextLocation)) As IWarning(Of ITextLocation)

            _warnings.Remove(continuousWarning)
            WarningList.Remove(continuousWarning)
            Return GetWarning(continuousWarning, run)

        End Function

        Private Function GetContiguousWarning(runAdapter As IRunAdapter) As IWarning(Of ITextLocation)

            ' run.Start is treated as 1-based (GetWarning subtracts 1), so a warning whose
            ' LastCharIndex is 6 matches a run starting at 8, the very next character; Any only
            ' short-circuits the search on an empty list.
            If _warnings.Any Then Return _warnings.FirstOrDefault(Function(warning As IWarning(Of ITextLocation)) warning.Location.LastCharIndex + 2 = runAdapter.Start)

            Return Nothing

        End Function

        Private Function GetWarning(warning As IWarning(Of ITextLocation), run As IRunAdapter) As IWarning(Of ITextLocation)

            ' The merged span keeps the earlier warning's start and adds the lengths: a
            ' 3-character warning at 4 plus a 2-character run gives start 4, length 5.
            Dim textLocation As New TextLocation(_shape, warning.Location.StartIndexInShapeText0Based, run.Length + warning.Location.Length)

            Return New HighlightedTextWarning(textLocation, GetContextWithoutNewLines(textLocation.Text))

        End Function

        Private Function GetWarning(run As IRunAdapter) As IWarning(Of ITextLocation)

            Dim textLocation As New TextLocation(_shape, run.Start - 1, run.Length)
            Return New HighlightedTextWarning(textLocation, GetContextWithoutNewLines(textLocation.Text))

        End Function

#End Region

    End Class

End Namespace
