' Opens the agenda wizard through one parameterless call.
Namespace PowerPoint.TOCV3.UI.AgendaWizard
Public Interface IAgendaWizardService

    Sub OpenAgendaWizard()
End Interface
End Namespace
