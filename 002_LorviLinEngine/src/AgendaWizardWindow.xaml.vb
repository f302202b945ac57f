' Wizard window bound to its view model; it closes once a design is applied.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AgendaWizard

Partial Public Class AgendaWizardWindow

    Public Sub New(viewModel As AgendaWizardViewModel)
        InitializeComponent()
        Me.DataContext = viewModel

        AddHandler viewModel.DesignApplied, Sub() Close()
    End Sub

End Class
