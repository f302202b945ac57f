' Raises WordStarted once Word has exactly one document open. Initialize subscribes to
' DocumentOpen and NewDocument and then checks immediately. Each check, at startup or from a
' handler, dispatches only when Documents.Count is 1, and on success it removes both handlers.
Imports System.ComponentModel
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports LorviLin.Engine.Onboarding.Infra.Events
Imports LorviLin.Common.Event

Namespace Onboarding.Infra.EventSources
    Partial Public Class WordStartedEventSource
        Implements IEventSource

        Private ReadOnly _application As MsWord.Application
        Private ReadOnly _eventDispatcher As IEventDispatcher

        Public Sub New(application As MsWord.Application, eventDispatcher As IEventDispatcher)
            If (application Is Nothing) Then Throw New ArgumentNullException(NameOf(application))
            _application = application
            _eventDispatcher = eventDispatcher
        End Sub

        Private Sub DispatchEvent()
            ' Any count other than 1 leaves the handlers in place. With no document at startup
            ' nothing happens until one is created; two or more open documents never pass this
            ' check.
            If Not _application.Documents.Count = 1 Then
                Exit Sub
            End If
            _eventDispatcher.Dispatch(New WordStarted())
            Me.RemoveHandlers()
        End Sub
    
        ''' <summary>Checks once at once (Word may start with its document), then on each document opened or created.</summary>
        Public Sub Initialize() Implements IEventSource.Initialize
            AddHandler _application.DocumentOpen, AddressOf OnDocument
            AddHandler _application.NewDocument, AddressOf OnDocument
            ' The handlers are added before this check. If the check succeeds, RemoveHandlers then
            ' removes the handlers just added. In the reverse order they would be attached after
            ' the removal and stay subscribed.
            DispatchEvent()
        End Sub

        Private Sub OnDocument(document As MsWord.Document)
            DispatchEvent()
        End Sub

        Friend Sub RemoveHandlers()
            RemoveHandler _application.DocumentOpen, AddressOf OnDocument
            RemoveHandler _application.NewDocument, AddressOf OnDocument
        End Sub
End Class
End Namespace
