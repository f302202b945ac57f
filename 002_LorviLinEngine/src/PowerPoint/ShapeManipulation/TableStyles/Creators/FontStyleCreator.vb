' Captures a PowerPoint text Font as a serializable FontStyle. The color is handed to the injected
' color creator.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.ShapeManipulation.TableStyles.Creators
    Public Class FontStyleCreator
        Implements IFontStyleCreator

        Private ReadOnly _colorStyleCreator As IColorStyleCreator

        Public Sub New(ByVal colorStyleCreator As IColorStyleCreator)
            _colorStyleCreator = colorStyleCreator
        End Sub

        Public Function CreateFrom(ByVal font As Microsoft.Office.Interop.PowerPoint.Font) As FontStyle Implements IFontStyleCreator.CreateFrom
            ' Bold, Italic and Underline are tri-state Office values flattened by the ToBoolean
            ' extension. Size and Name are copied as read, so a range with mixed formatting yields
            ' whatever the Font object reports.
            Return New FontStyle() With {.Bold = font.Bold.ToBoolean,
                                         .Italic = font.Italic.ToBoolean,
                                         .Underline = font.Underline.ToBoolean,
                                         .Size = font.Size,
                                         .Name = font.Name,
                                         .Color = _colorStyleCreator.CreateFrom(font.Color)}
        End Function
    End Class
End Namespace
