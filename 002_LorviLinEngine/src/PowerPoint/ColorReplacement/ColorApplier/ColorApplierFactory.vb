' Chooses how a picked color will be written. If its OLE value matches one of the given theme
' colors, the theme applier keeps the theme link and brightness; otherwise a plain RGB applier is
' used.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Linq
Imports Microsoft.VisualBasic
Imports LorviLin.Engine.PowerPoint.Helpers

Namespace PowerPoint.ColorReplacement.ColorApplier

    Public Class ColorApplierFactory
        Implements IColorApplierFactory

        Public Function Create(ByVal themeColors As IEnumerable(Of ThemeColorWithBrightness), ByVal Color As Color) As IColorApplier Implements IColorApplierFactory.Create
            Dim ole As Integer = ColorTranslator.ToOle(Color)
            ' FirstOrDefault returns the first theme entry with an equal OLE value when several
            ' share it, and Nothing when none match.
            Dim themeColor = themeColors.FirstOrDefault(Function(c) c.Ole = ole)

            If IsNothing(themeColor) Then
                Return New RgbColorApplier(ole)
            Else
                Return New ThemeColorApplier(themeColor)
            End If
        End Function
    End Class
End Namespace
