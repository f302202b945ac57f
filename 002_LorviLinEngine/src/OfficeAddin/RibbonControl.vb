' Wraps a ribbon control ID and looks up its label again on every read.
Namespace OfficeAddin
    Public Class RibbonControl

        Public ReadOnly Property ControlID As String

        Public ReadOnly Property Label As String
            Get
                Return LorviLinRibbon.GetLabel(ControlID)
            End Get
        End Property

        Public Sub New(controlId As String)
            Me.ControlID = controlId
        End Sub

        Public Sub Invalidate()
            ' Does nothing while no ribbon is loaded, that is, while Ribbon is Nothing.
            LorviLinRibbon.Ribbon?.InvalidateControl(ControlID)
        End Sub
    End Class
End Namespace
