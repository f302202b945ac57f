' Watches PowerPoint's window selection and dispatches TableSelected each time the selection is
' exactly one shape that holds a table. The handler stays subscribed for the object's lifetime, so
' each qualifying selection change raises a new event.
Imports System.ComponentModel
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.Activation
Imports LorviLin.Engine.Office
Imports LorviLin.Engine.Onboarding.Infra.Events
Imports LorviLin.Common.Event
Imports LorviLin.Engine.Tools.Async

Namespace Onboarding.Infra.EventSources
    Public Class TableSelectedEventSource
        Implements IEventSource

        Private ReadOnly _application As MsPowerPoint.Application
        Private ReadOnly _eventDispatcher As IEventDispatcher

        Public Sub New(application As MsPowerPoint.Application, eventDispatcher As IEventDispatcher)
            If (application Is Nothing) Then Throw New ArgumentNullException(NameOf(application))

            _application = application
            _eventDispatcher = eventDispatcher
        End Sub

    
        Public Sub Initialize() Implements IEventSource.Initialize
            AddHandler _application.WindowSelectionChange, AddressOf OnSelectionChange
        End Sub

        ''' <summary>Dispatches TableSelected when the selection is a single table.</summary>
        Private Sub OnSelectionChange(selection As MsPowerPoint.Selection)
            Try
                ' The AndAlso chain short-circuits. ShapeRange is read only for shape selections,
                ' and HasTable only when exactly one shape is selected. For example, two selected
                ' tables give Count 2 and dispatch nothing. HasTable must equal msoTrue; any other
                ' tri-state value fails the test.
                If selection.Type = MsPowerPoint.PpSelectionType.ppSelectionShapes AndAlso
                   selection.ShapeRange.Count = 1 AndAlso
                   selection.ShapeRange.HasTable = Microsoft.Office.Core.MsoTriState.msoTrue Then
                    _eventDispatcher.Dispatch(New TableSelected())
                End If
            Catch ex As Exception
                ' A selection that cannot be read (a closing window) is not a table.
            End Try
        End Sub
End Class
End Namespace
