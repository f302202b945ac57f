' Converts a PowerPoint LineFormat into a serializable BorderStyle and hands the line's fore color
' to the injected color creator. A border that counts as invisible short-circuits, so only its
' Transparency is set, to 1.
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.ShapeManipulation.TableStyles.Creators
    Public Class BorderStyleCreator
        Implements IBorderStyleCreator

        Private ReadOnly _colorStyleCreator As IColorStyleCreator

        Public Sub New(ByVal colorStyleCreator As IColorStyleCreator)
            _colorStyleCreator = colorStyleCreator
        End Sub

        Public Function CreateFrom(ByVal border As Microsoft.Office.Interop.PowerPoint.LineFormat) As BorderStyle Implements IBorderStyleCreator.CreateFrom
            Dim borderStyle As New BorderStyle
            ' An invisible border keeps the other properties at their defaults, so no color is
            ' read from it.
            If IsInvisible(border) Then
                borderStyle.Transparency = 1
                Return borderStyle
            End If
            borderStyle.Transparency = border.Transparency
            borderStyle.DashStyle = border.DashStyle
            borderStyle.Weight = border.Weight
            borderStyle.Color = _colorStyleCreator.CreateFrom(border.ForeColor)
            Return borderStyle
        End Function

        Private Shared Function IsInvisible(ByVal border As Microsoft.Office.Interop.PowerPoint.LineFormat) As Boolean
            ' A weight within 0.00001 of zero counts as zero, so 0.000005 is invisible. A negative
            ' weight, a transparency within 0.00001 of 1, or a Visible flag that converts to False
            ' also makes the border invisible.
            Return Not border.Visible.ToBoolean OrElse border.Weight.AlmostEquals(0, 0.00001F) OrElse border.Weight < 0 OrElse border.Transparency.AlmostEquals(1, 0.00001F)
        End Function
    End Class
End Namespace
