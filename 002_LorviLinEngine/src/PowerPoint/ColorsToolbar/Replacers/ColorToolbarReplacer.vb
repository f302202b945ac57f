' Routes a toolbar color action by what is selected. When the first selected shape is a table, the
' whole selection goes to the table-cell replacer so that only the chosen cells get the new fill.
' Otherwise slides go to the slides replacer and each selected shape goes to the ambiguous shape
' replacer, as in SelectionColorReplacer.
Imports System
Imports System.Linq
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.ColorReplacement
Imports LorviLin.Engine.PowerPoint.ColorReplacement.ColorReplacers
Imports LorviLin.Engine.Tools.Extensions
Imports PPT = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorsToolbar.Replacers

    Public Class ColorToolbarReplacer
        Implements IColorToolbarReplacer

        Private ReadOnly _ambiguousShapeColorReplacer As IAmbiguousShapeColorReplacer
        Private ReadOnly _slidesColorReplacer As ISlidesColorReplacer
        Private ReadOnly _tableCellColorReplacer As ITableCellColorReplacer

        Public Sub New(ByVal slidesColorReplacer As ISlidesColorReplacer, ByVal ambiguousShapeColorReplacer As IAmbiguousShapeColorReplacer, ByVal tableCellColorReplacer As ITableCellColorReplacer)
            _slidesColorReplacer = slidesColorReplacer
            _ambiguousShapeColorReplacer = ambiguousShapeColorReplacer
            _tableCellColorReplacer = tableCellColorReplacer
        End Sub

        Public Sub Replace(ByVal selection As PPT.Selection, ByVal colorReplacementAction As IColorReplacementAction) Implements IColorToolbarReplacer.Replace
            ' Only the first shape is tested, so a selection that starts with a table goes
            ' entirely down the table-cell path, even if other shapes follow it.
            If selection.SaferShapes().First().IsTable() Then
                _tableCellColorReplacer.Replace(selection, colorReplacementAction)
            Else
                Select Case selection.Type
                    Case PPT.PpSelectionType.ppSelectionNone, PPT.PpSelectionType.ppSelectionSlides
                        _slidesColorReplacer.Replace(selection.SaferSlides(), colorReplacementAction)
                    Case PPT.PpSelectionType.ppSelectionShapes, PPT.PpSelectionType.ppSelectionText
                        selection.SaferShapes().ForEach(Sub(shape) _ambiguousShapeColorReplacer.TryReplace(shape, colorReplacementAction))
                    ' Any other selection type returns without changing anything.
                    Case Else
                        Return
                End Select
            End If
        End Sub
    End Class
End Namespace
