' Pairs one PowerPoint border side with the border style for it; RowStyle builds these either with
' an outer border style, to force that side, or with Nothing, for a side that gets no style.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable

Namespace PowerPoint.ShapeManipulation.TableStyles.Styles
    Public Structure BorderInstruction
        Public ReadOnly Property BorderType As Microsoft.Office.Interop.PowerPoint.PpBorderType
        Public ReadOnly Property BorderStyle As IBorderStyle

        Public Sub New(borderType As Microsoft.Office.Interop.PowerPoint.PpBorderType, borderStyle As IBorderStyle)
            Me.BorderType = borderType
            Me.BorderStyle = borderStyle
        End Sub

    End Structure
End Namespace
