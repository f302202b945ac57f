' Builds a margin style from a text frame by copying its left, right, top and bottom margins
' unchanged.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable

Namespace PowerPoint.ShapeManipulation.TableStyles.Creators

Friend Class MarginStyleCreator
    Implements IMarginStyleCreator

    Public Function CreateFrom(textFrame As Microsoft.Office.Interop.PowerPoint.TextFrame) As IMarginStyle Implements IMarginStyleCreator.CreateFrom
        Return New MarginStyle With {
            .Left = textFrame.MarginLeft,
            .Right = textFrame.MarginRight,
            .Top = textFrame.MarginTop,
            .Bottom = textFrame.MarginBottom
        }
    End Function
End Class

End Namespace
