Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers.FontStyleCheck
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Focusers

Namespace PowerpointToolbox.SlideCheck.Fixers
    Friend NotInheritable Class GroupFixerFactory
        Private Sub New()
        End Sub

        ''' <summary>
        ''' One fixer a font: it runs, for every sub-warning offering that font, the sub-warning's
        ''' fixer. Fonts keep the order in which the sub-warnings first offer them.
        ''' </summary>
        Public Shared Function BuildFixerForAllSubWarnings(subWarnings As List(Of IGroupableWarning), focuser As IFocuser) As List(Of IFixer)
            Dim fixers = subWarnings.SelectMany(Function(warning) warning.Fixers).ToList()
            Dim result As New List(Of IFixer)
            result.AddRange(Group(fixers.OfType(Of FontFixer(Of Common.Style.FontStyle)), focuser))
            result.AddRange(Group(fixers.OfType(Of FontFixer(Of FontName)), focuser))
            Return result
        End Function

        Private Shared Function Group(Of T As Common.Style.IFontWithDescription)(fixers As IEnumerable(Of FontFixer(Of T)), focuser As IFocuser) As IEnumerable(Of IFixer)
            Return fixers.GroupBy(Function(fixer) fixer.Font) _
                         .Select(Function(sameFont) New GroupedFontFixer(Of T)(sameFont.Key, sameFont.ToList(), focuser))
        End Function
    End Class
End Namespace
