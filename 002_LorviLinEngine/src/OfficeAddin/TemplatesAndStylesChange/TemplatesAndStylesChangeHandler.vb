Imports LorviLin.Common.Event
Imports LorviLin.Engine.TemplatesAndStyles.Infra.Events

Namespace OfficeAddin.TemplatesAndStylesChange
    ''' <summary>
    ''' Records which kinds of templates and styles changed (the Signal calls) until
    ''' SignalAllIsUpToDate clears them. DispatchEventIfNeeded dispatches one TemplatesAndStylesChanged
    ''' for all the signals received since the previous dispatch, and nothing when there were none.
    ''' One shared Instance serves the add-in.
    ''' </summary>
    Public Class TemplatesAndStylesChangeHandler
        Implements ITemplatesAndStylesChangeHandler

        Private Shared ReadOnly _instance As New Lazy(Of TemplatesAndStylesChangeHandler)(Function() New TemplatesAndStylesChangeHandler(New EventDispatcher()))

        Public Shared ReadOnly Property Instance As TemplatesAndStylesChangeHandler
            Get
                Return _instance.Value
            End Get
        End Property

        Private ReadOnly _lock As New Object
        Private _signalledSinceLastDispatch As Boolean

        Public Sub New(eventDispatcher As IEventDispatcher)
            Me.EventDispatcher = eventDispatcher
        End Sub

        ''' <summary>Where TemplatesAndStylesChanged goes; processors subscribe to it here.</summary>
        Public ReadOnly Property EventDispatcher As IEventDispatcher

        Public ReadOnly Property HasPendingPowerPointTemplatesChanges As Boolean Implements ITemplatesAndStylesChangeHandler.HasPendingPowerPointTemplatesChanges
        Public ReadOnly Property HasPendingPowerPointTableStylesChanges As Boolean Implements ITemplatesAndStylesChangeHandler.HasPendingPowerPointTableStylesChanges
        Public ReadOnly Property HasPendingPowerPointDefaultTemplateChanges As Boolean Implements ITemplatesAndStylesChangeHandler.HasPendingPowerPointDefaultTemplateChanges
        Public ReadOnly Property HasPendingPowerPointTemplatesOrderChanges As Boolean Implements ITemplatesAndStylesChangeHandler.HasPendingPowerPointTemplatesOrderChanges
        Public ReadOnly Property HasPendingExcelThemesChanges As Boolean Implements ITemplatesAndStylesChangeHandler.HasPendingExcelThemesChanges
        Public ReadOnly Property HasPendingWordTemplatesChanges As Boolean Implements ITemplatesAndStylesChangeHandler.HasPendingWordTemplatesChanges

        Public ReadOnly Property HasPendingTemplatesAndStylesChanges As Boolean Implements ITemplatesAndStylesChangeHandler.HasPendingTemplatesAndStylesChanges
            Get
                Return HasPendingPowerPointTemplatesChanges OrElse HasPendingPowerPointTableStylesChanges OrElse
                       HasPendingPowerPointDefaultTemplateChanges OrElse HasPendingPowerPointTemplatesOrderChanges OrElse
                       HasPendingExcelThemesChanges OrElse HasPendingWordTemplatesChanges
            End Get
        End Property

        Public Sub SignalPowerPointTemplatesOutOfDate() Implements ITemplatesAndStylesChangeHandler.SignalPowerPointTemplatesOutOfDate
            Signal(Sub() _HasPendingPowerPointTemplatesChanges = True)
        End Sub

        Public Sub SignalPowerPointDefaultTemplateHasChanged() Implements ITemplatesAndStylesChangeHandler.SignalPowerPointDefaultTemplateHasChanged
            Signal(Sub() _HasPendingPowerPointDefaultTemplateChanges = True)
        End Sub

        Public Sub SignalPowerPointTemplatesOrderHasChanged() Implements ITemplatesAndStylesChangeHandler.SignalPowerPointTemplatesOrderHasChanged
            Signal(Sub() _HasPendingPowerPointTemplatesOrderChanges = True)
        End Sub

        Public Sub SignalPowerPointTableStylesOutOfDate() Implements ITemplatesAndStylesChangeHandler.SignalPowerPointTableStylesOutOfDate
            Signal(Sub() _HasPendingPowerPointTableStylesChanges = True)
        End Sub

        Public Sub SignalExcelStylesOutOfDate() Implements ITemplatesAndStylesChangeHandler.SignalExcelStylesOutOfDate
            Signal(Sub() _HasPendingExcelThemesChanges = True)
        End Sub

        Public Sub SignalWordTemplatesOutOfDate() Implements ITemplatesAndStylesChangeHandler.SignalWordTemplatesOutOfDate
            Signal(Sub() _HasPendingWordTemplatesChanges = True)
        End Sub

        Public Sub SignalAllIsUpToDate() Implements ITemplatesAndStylesChangeHandler.SignalAllIsUpToDate
            SyncLock _lock
                _HasPendingPowerPointTemplatesChanges = False
                _HasPendingPowerPointTableStylesChanges = False
                _HasPendingPowerPointDefaultTemplateChanges = False
                _HasPendingPowerPointTemplatesOrderChanges = False
                _HasPendingExcelThemesChanges = False
                _HasPendingWordTemplatesChanges = False
                _signalledSinceLastDispatch = False
            End SyncLock
        End Sub

        Public Sub DispatchEventIfNeeded() Implements ITemplatesAndStylesChangeHandler.DispatchEventIfNeeded
            SyncLock _lock
                If Not _signalledSinceLastDispatch Then Return
                _signalledSinceLastDispatch = False
            End SyncLock
            EventDispatcher.Dispatch(New TemplatesAndStylesChanged())
        End Sub

        Private Sub Signal(setFlag As Action)
            SyncLock _lock
                setFlag()
                _signalledSinceLastDispatch = True
            End SyncLock
        End Sub
    End Class
End Namespace
