' Table decorator that handles styled tables differently. A table with a named style has only its
' first row recolored through the row replacer, while an unstyled table is passed whole to the
' wrapped table replacer.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.ColorReplacement
Imports LorviLin.Engine.PowerPoint.ColorReplacement.ColorReplacers

Namespace PowerPoint.ZalderenSpecifics

    Public Class ZalderenSpecificTableColorReplacer

        Implements ITableColorReplacer

        Private ReadOnly _decoratedTableColorReplacer As ITableColorReplacer
        Private ReadOnly _rowColorReplacer As IRowColorReplacer

        Public Sub New(decoratedTableColorReplacer As ITableColorReplacer, rowColorReplacer As IRowColorReplacer)
            _decoratedTableColorReplacer = decoratedTableColorReplacer
            _rowColorReplacer = rowColorReplacer
        End Sub

        Public Sub Replace(table As Table, colorReplacementAction As IColorReplacementAction) Implements ITableColorReplacer.Replace
            ' A null Style yields a null name through ?., which counts as empty and so goes to the
            ' wrapped replacer. Rows is 1-based, so Rows(1) is the first row.
            If Not String.IsNullOrEmpty(table.Style?.Name) Then
                _rowColorReplacer.Replace(table.Rows(1), colorReplacementAction)
            Else
                _decoratedTableColorReplacer.Replace(table, colorReplacementAction)
            End If
        End Sub

    End Class

End Namespace
