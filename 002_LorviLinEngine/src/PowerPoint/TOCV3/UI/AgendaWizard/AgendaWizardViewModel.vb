' Wraps the design applier view model. On each DesignApplied event from it, re-raises its own
' DesignApplied and dispatches an AgendaDesignApplied event through the event dispatcher.
Imports LorviLin.Common.Event
Imports LorviLin.Engine.Onboarding.Infra.Events

Namespace PowerPoint.TOCV3.UI.AgendaWizard
    Public Class AgendaWizardViewModel
        Private ReadOnly _eventDispatcher As IEventDispatcher

        Public Sub New(agendaDesignApplierViewModel As AgendaDesignApplierViewModel, eventDispatcher As IEventDispatcher)
            _AgendaDesignApplierViewModel = agendaDesignApplierViewModel
            _eventDispatcher = eventDispatcher
            AddHandler Me.AgendaDesignApplierViewModel.DesignApplied, AddressOf OnDesignApplied
        End Sub

        Public ReadOnly Property AgendaDesignApplierViewModel As AgendaDesignApplierViewModel

        Private Sub OnDesignApplied()
            ' Local subscribers are notified before the application-wide event is dispatched.
            RaiseEvent DesignApplied()

            _eventDispatcher.Dispatch(New AgendaDesignApplied())
        End Sub

        Public Event DesignApplied()
    End Class
End Namespace
