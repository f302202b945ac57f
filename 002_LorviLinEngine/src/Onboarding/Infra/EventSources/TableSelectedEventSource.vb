Imports System.ComponentModel
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.Activation
Imports LorviLin.Engine.Office
Imports LorviLin.Engine.Onboarding.Infra.Events
Imports LorviLin.Common.Event
Imports LorviLin.Engine.Tools.Async

Namespace Onboarding.Infra.EventSources
    ''' <summary>
    ''' Holds the PowerPoint application and the dispatcher. Only the application is checked for
    ''' null, and a null dispatcher is accepted.
    ''' </summary>
    Public Class TableSelectedEventSource
        Implements IEventSource

        Private ReadOnly _application As MsPowerPoint.Application
        Private ReadOnly _eventDispatcher As IEventDispatcher

        Public Sub New(application As MsPowerPoint.Application, eventDispatcher As IEventDispatcher)
            If (application Is Nothing) Then Throw New ArgumentNullException(NameOf(application))

            _application = application
            _eventDispatcher = eventDispatcher
        End Sub

    End Class
End Namespace
