' Turns Excel's NewWorkbook application event into a WorkbookCreated event on the dispatcher.
' Nothing is dispatched until Initialize subscribes, and calling Initialize twice subscribes
' twice, so each new workbook would then dispatch two events.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.[Event]
Imports LorviLin.Engine.Onboarding.Infra.Events

Namespace TemplatesAndStyles.Infra.Event_Sources
''' <summary>
''' Dispatch <see cref="WorkbookCreated" /> typed event when creating a workbook
''' </summary>
Public Class WorkbookCreatedEventSource
    Implements IEventSource

    Private ReadOnly _application As Application
    Private ReadOnly _eventDispatcher As IEventDispatcher

    ''' <param name="application">The Excel application</param>
    ''' <param name="eventDispatcher">The eventDispatcher</param>
    Public Sub New(application As Application, eventDispatcher As IEventDispatcher)
        _application = application
        _eventDispatcher = eventDispatcher
    End Sub

    ''' <summary>
    ''' The signature matches the NewWorkbook event so AddressOf can bind it; the workbook itself is
    ''' dropped and subscribers receive no reference to it.
    ''' </summary>
    Private Sub Dispatch(wb As Workbook)
        _eventDispatcher.Dispatch(New WorkbookCreated())
    End Sub

    Public Sub Initialize() Implements IEventSource.Initialize
        AddHandler _application.NewWorkbook, AddressOf Dispatch
    End Sub
End Class
End Namespace
