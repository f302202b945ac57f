' Sends one shape to the right color replacer. Inaccessible shapes are skipped, tables go to the
' table replacer, groups are walked member by member through TryReplace again, and all other
' shapes go to the plain shape replacer. The shared factory wires one ShapeColorReplacer into both
' the direct path and the table, row and cell chain, so table cells are recolored exactly like
' ordinary shapes. Any exception raised while handling a shape is swallowed, so one failing shape
' does not stop the rest.
Imports LorviLin.Engine.Tools.Extensions
Imports PPT = Microsoft.Office.Interop.PowerPoint
Imports OfficeCore = Microsoft.Office.Core

Namespace PowerPoint.ColorReplacement.ColorReplacers

    Public Class AmbiguousShapeColorReplacer
        Implements IAmbiguousShapeColorReplacer

        Private ReadOnly _shapeColorReplacer As IShapeColorReplacer
        Private ReadOnly _tableColorReplacer As ITableColorReplacer

        Public Sub New(ByVal shapeColorReplacer As IShapeColorReplacer, ByVal tableColorReplacer As ITableColorReplacer)
            _shapeColorReplacer = shapeColorReplacer
            _tableColorReplacer = tableColorReplacer
        End Sub

        Public Shared Function CreateRegularFreezeColor() As IAmbiguousShapeColorReplacer
            Dim shapeColorReplacer As New ShapeColorReplacer(New TextFrameColorReplacer(), New TextFrame2ColorReplacer())
            Dim tableColorReplacer As New TableColorReplacer(New RowColorReplacer(New CellColorReplacer(shapeColorReplacer)))
            Return New AmbiguousShapeColorReplacer(shapeColorReplacer, tableColorReplacer)
        End Function

        Public Sub TryReplace(ByVal shape As PPT.Shape, ByVal colorReplacementAction As IColorReplacementAction) Implements IAmbiguousShapeColorReplacer.TryReplace
            Try
                If Not shape.IsAccessible() Then
                    Return
                End If

                ' IsTable is checked before the Select, so a shape it recognizes never reaches the
                ' msoTable case; that case still handles shapes whose Type reports msoTable.
                If shape.IsTable() Then
                    _tableColorReplacer.Replace(shape.Table, colorReplacementAction)
                    Return
                End If

                Select Case shape.Type
                    Case OfficeCore.MsoShapeType.msoTable
                        _tableColorReplacer.Replace(shape.Table, colorReplacementAction)
                    Case OfficeCore.MsoShapeType.msoGroup
                        ReplaceInGroup(shape.GroupItems, colorReplacementAction)
                    Case Else
                        _shapeColorReplacer.Replace(shape, colorReplacementAction)
                End Select
            Catch
            End Try
        End Sub

        Private Sub ReplaceInGroup(ByVal groupShapes As PPT.GroupShapes, ByVal colorReplacementAction As IColorReplacementAction)
            For Each groupShape As PPT.Shape In groupShapes
                ' Recursion through TryReplace reaches nested groups at any depth and gives each
                ' member its own accessibility check and exception guard.
                TryReplace(groupShape, colorReplacementAction)
            Next
        End Sub
    End Class
End Namespace
