' Editing step that hides the master's background graphics on a single custom layout. The
' constructor only stores the layout, and Execute applies the change.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Helpers.OperationsOnMastersAndLayouts.EditionSteps

    Public Class HideBackgroundGraphics
        Implements IStep

#Region "Variables"

        Private ReadOnly _layout As CustomLayout

#End Region

#Region "Constructor"

        Public Sub New(layout As CustomLayout)
            _layout = layout
        End Sub

#End Region

#Region "Public methods"

        Public Sub Execute() Implements IStep.Execute
            ' Turns off display of the master's shapes on this layout only.
            _layout.DisplayMasterShapes = MsoTriState.msoFalse
        End Sub

#End Region

    End Class

End Namespace
