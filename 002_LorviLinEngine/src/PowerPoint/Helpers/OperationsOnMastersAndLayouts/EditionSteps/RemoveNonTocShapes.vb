' Editing step that strips a custom layout down to its table-of-contents shapes. Execute deletes
' every layout shape that the TOC check rejects.
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Extensions
Imports Ppt = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Helpers.OperationsOnMastersAndLayouts.EditionSteps

    Public Class RemoveNonTocShapes
        Implements IStep

#Region "Variables"

        Private ReadOnly _layout As Ppt.CustomLayout

#End Region

#Region "Constructor"

        Public Sub New(layout As Ppt.CustomLayout)
            _layout = layout
        End Sub

#End Region

#Region "Public methods"

        Public Sub Execute() Implements IStep.Execute
            ' Shapes that ShapeDAL.IsTocShape accepts are left in place. A layout with no shapes
            ' is left unchanged.
            _layout.Shapes.ToList.Where(Function(s) Not ShapeDAL.IsTocShape(s)).ForEach(Sub(s) s.Delete())
        End Sub

#End Region

    End Class

End Namespace
