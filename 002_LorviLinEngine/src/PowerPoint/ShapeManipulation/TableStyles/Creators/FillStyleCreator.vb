' Builds a fill style from a fill format by turning its fore colour into a colour style through
' the injected creator and pairing it with the transparency.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable

Namespace PowerPoint.ShapeManipulation.TableStyles.Creators

Public Class FillStyleCreator
    Implements IFillStyleCreator

    Private ReadOnly _colorStyleCreator As IColorStyleCreator

    Public Sub New(colorStyleCreator As IColorStyleCreator)
        _colorStyleCreator = colorStyleCreator
    End Sub

    Public Function CreateFrom(fillFormat As Microsoft.Office.Interop.PowerPoint.FillFormat) As IFillStyle Implements IFillStyleCreator.CreateFrom
        ' Only the fore colour and transparency are read; other fill settings do not enter the
        ' style.
        Dim color = fillFormat.ForeColor
        Dim transparency = fillFormat.Transparency

        Return New FillStyle(_colorStyleCreator.CreateFrom(color), transparency)
    End Function

End Class

End Namespace
