' Builds an alignment style from a text frame, taking vertical alignment from its anchor and
' horizontal alignment from the paragraph format of its text.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable

Namespace PowerPoint.ShapeManipulation.TableStyles.Creators

Friend Class AlignmentStyleCreator
    Implements IAlignmentStyleCreator

    Public Function CreateFrom(textFrame As Microsoft.Office.Interop.PowerPoint.TextFrame) As IAlignmentStyle Implements IAlignmentStyleCreator.CreateFrom
        Return New AlignmentStyle With {
            .VerticalAlignment = textFrame.VerticalAnchor,
            .HorizontalAlignment = textFrame.TextRange.ParagraphFormat.Alignment
        }
    End Function
End Class

End Namespace
