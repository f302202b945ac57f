' Replaces one OLE color with another in Office format objects through the OfficeColorReplacer
' base. In PowerPoint, fill formats with a pattern or gradient background are skipped entirely.
Imports PowerPointInterop = Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.PowerPoint.ColorReplacement

Namespace Tools.Office
    Friend Class FormatColorReplacer
        Inherits OfficeColorReplacer

        Public Sub New(fromColorOle As Integer, toColorOle As Integer)
            MyBase.New(fromColorOle, toColorOle)
        End Sub

        Public Overrides Sub ApplyInForeColorAndBackColorProperties(format As Object)
            If IsPowerPoint Then
                Dim fillFormat = CType(format, PowerPointInterop.FillFormat)
                If fillFormat.HasPatternBackground OrElse fillFormat.HasGradientBackground Then
                    Return
                End If
            End If
            MyBase.ApplyInForeColorAndBackColorProperties(format)
        End Sub

        ''' <summary>
        ''' Line formats go straight to the base replacement and bypass the pattern and gradient
        ''' check that the override applies to fills.
        ''' </summary>
        Public Sub ReplaceInLineFormat(lineFormat As Object)
            MyBase.ApplyInForeColorAndBackColorProperties(lineFormat)
        End Sub
    End Class
End Namespace
