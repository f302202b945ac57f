Imports System.Windows.Forms

Namespace PowerpointToolbox.TOCV3.UI
    ''' <summary>
    ''' The integrator's agenda settings for the presentation under edit: its TocContentOptions in a
    ''' property grid. Closing the form stores the options on the presentation and refreshes the
    ''' agenda. One form at a time; it can be left and resumed (TocInterface).
    ''' </summary>
    Public Class TocEditForm
        Inherits Form

        Private Shared _instance As TocEditForm

        Public ReadOnly Property ControllerUnderEdition As TocController

        Private Sub New(controller As TocController)
            ControllerUnderEdition = controller
            Text = controller.Toc.Pres.Name
            Width = 520
            Height = 640
            Controls.Add(New PropertyGrid() With {.Dock = DockStyle.Fill, .SelectedObject = controller.Toc.tocOptions})
        End Sub

        Public Shared ReadOnly Property ExistsInstance As Boolean
            Get
                Return _instance IsNot Nothing AndAlso Not _instance.IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' The form of the edit under way, else a new one for the active presentation's agenda.
        ''' </summary>
        Public Shared ReadOnly Property GetInstance As TocEditForm
            Get
                If Not ExistsInstance Then _instance = New TocEditForm(TocControllerProvider.GetActiveController(Nothing))
                Return _instance
            End Get
        End Property

        Public Shared Sub DisposeInstance()
            If _instance IsNot Nothing Then _instance.Dispose()
            _instance = Nothing
        End Sub

        Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
            MyBase.OnFormClosed(e)
            ControllerUnderEdition.Toc.SaveOptions()
            ControllerUnderEdition.RefreshToc(True, True, True, False)
            DisposeInstance()
        End Sub
    End Class
End Namespace
