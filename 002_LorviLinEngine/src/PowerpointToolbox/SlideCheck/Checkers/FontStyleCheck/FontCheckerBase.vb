' Checks each text run of a shape against a set of accepted font values and turns every mismatch
' into a warning. A subclass supplies the value compared (T), the accepted set, which shapes to
' skip and how a warning is built; the base only runs the loop. Check returns the warnings found
' for one shape and also appends each one to WarningList, so results build up across calls.
' BaseCheck exposes the same logic through the general IChecker interface.
Imports Microsoft.Office.Core
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings

Namespace PowerpointToolbox.SlideCheck.Checkers.FontStyleCheck
Friend MustInherit Class FontCheckerBase(Of T)
    Inherits TextChecker
    Implements IFontStyleChecker

    Public MustOverride ReadOnly Property Name As String Implements IChecker(Of IShapeLocation).Name

    Protected MustOverride Function MustIgnoreShape(shape As IShapeAdapter) As Boolean

    Protected MustOverride Function GetAcceptedFonts(shape As IShapeFromSlide) As HashSet(Of T)

    Protected MustOverride Function BuildFromRun(run As IRunAdapter) As T

    Protected MustOverride Function BuildWarning(shapeLocation As IShapeLocation, run As IRunAdapter, currentFont As T,
                                                 acceptedFonts As HashSet(Of T)) As IGroupableWarning

    Public Function Check(shapeLocation As IShapeLocation) As IEnumerable(Of IGroupableWarning) Implements IFontStyleChecker.Check
        Dim warnings As New List(Of IGroupableWarning)
        Dim shape = shapeLocation.Shape

        If MustIgnoreShape(shape) Then
            Return warnings
        End If

        Dim acceptedFonts As HashSet(Of T) = GetAcceptedFonts(shape)

        ' An empty accepted set gives nothing to compare against, so the shape yields no warnings
        ' instead of flagging every run.
        If Not acceptedFonts.Any() Then Return warnings

        For Each run In shape.TextRange.Runs
            Dim currentFontName = BuildFromRun(run)

            ' Membership uses the HashSet's default equality for T; for String that is
            ' case-sensitive, so "Arial" and "arial" differ.
            If Not acceptedFonts.Contains(currentFontName) Then

                Dim warning = BuildWarning(shapeLocation, run, currentFontName, acceptedFonts)

                warnings.Add(warning)
                ' The warning goes both to the list returned for this shape and to WarningList,
                ' which keeps every warning from earlier calls.
                WarningList.Add(warning)
            End If
        Next

        Return warnings
    End Function

    Public Function BaseCheck(location As IShapeLocation) As IEnumerable(Of IWarning(Of ILocation)) _
        Implements IChecker(Of IShapeLocation).Check
        ' The returned list is passed through unchanged under the wider IWarning(Of ILocation)
        ' element type.
        Return Check(location)
    End Function
End Class
End Namespace
