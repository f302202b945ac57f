' Turns rule enum values into new checker instances, with one overload for general rules and one
' for font style rules. The general overload returns Object because its checkers differ in type,
' so the caller has to sort or cast the results. Both library-outdated checkers get the same
' shared popup displayer. WithExceptionsCatching wraps each given checker in
' CheckerCatchingExceptions.
Imports System.ComponentModel
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers.FontStyleCheck
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Focusers

Namespace PowerpointToolbox.SlideCheck
Friend Class CheckerFactory

    ''' <summary>
    ''' Created once for the class and passed to both library-outdated checkers, so they share one
    ''' displayer and its host wrapper.
    ''' </summary>
    Private Shared ReadOnly _commonAttachedWindowPopupDisplayer As New AttachedPopupWindowDisplayer(New SlideCheckPaneHostFormWrapper)

    Public Shared Function Build(rule As Rule) As Object
        Select Case rule
            Case Rule.DoubleSpace
                Return New DoubleSpaceChecker

            Case Rule.PunctuationSpace
                Return New PunctuationSpaceChecker

            Case Rule.EmptyPlaceholder
                Return New EmptyPlaceholderChecker

            Case Rule.ShapeAlignment
                Return New ShapeAlignmentChecker

            Case Rule.LibraryShapeOutdated
                Return New LibraryShapeV2OutdatedChecker(_commonAttachedWindowPopupDisplayer)

            Case Rule.LibrarySlideOutdated
                Return New LibrarySlideV2OutdatedChecker(_commonAttachedWindowPopupDisplayer)

            Case Rule.HighlightedText
                Return New HighlightedTextChecker

            Case Rule.FontStyle
                ' Named with its full Global path because this type lies under the PowerPoint
                ' namespace, not under the imported PowerpointToolbox FontStyleCheck namespace.
                Return New Global.LorviLin.Engine.PowerPoint.SlideCheck.Checkers.FontStyleCheck.FontStyleChecker()

            Case Else
                Throw New InvalidEnumArgumentException("rule")
        End Select
    End Function

    Public Shared Function Build(rule As FontStyleRules) As IFontStyleChecker
        Select Case rule
            Case FontStyleRules.FontDeviationFromLayout
                ' Each call builds a new mapper, so no mapper state is shared between checkers.
                Return New FontStyleCheck.FontDeviationFromLayoutAndMasterChecker(New FontStyleCheck.PlaceholderSlideToLayoutMapper())

            Case FontStyleRules.NonCompliantFont
                Return New FontStyleCheck.NonCompliantFontChecker()

            Case Else
                Throw New InvalidEnumArgumentException("rule")
        End Select
    End Function

    ''' <summary>
    ''' Returns a new list with one wrapper per input checker, in input order. OfType casts the
    ''' wrappers back to the interface and would silently drop any wrapper that did not implement
    ''' it.
    ''' </summary>
    Public Shared Function WithExceptionsCatching(Of TLocation As ILocation)(checkers As IEnumerable(Of IChecker(Of TLocation))) As List(Of IChecker(Of TLocation))
        Return checkers.
            Select(Function(checker) New CheckerCatchingExceptions(Of TLocation)(checker)).
            OfType(Of IChecker(Of TLocation)).
            ToList()
    End Function

End Class
End Namespace
