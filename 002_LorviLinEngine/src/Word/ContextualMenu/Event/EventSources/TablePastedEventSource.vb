' Detects a table pasted into the Word document and reports it as a pasted inline element. Before
' a paste, it records the selection context and tags every existing table. On the next selection
' change it looks for tables without the tag. If exactly one is found, it wraps that table with
' the recorded context and dispatches InlineElementPasted. The table is then remembered, so
' selecting it again dispatches LastPastedInlineElementSelected until a new paste starts or the
' clipboard changes. BeforePaste must arrive before SelectionChanged for a table to be detected.
Imports Microsoft.Office.Interop.Word
Imports LorviLin.Common.Event
Imports LorviLin.Engine.PowerPoint.Event
Imports LorviLin.Engine.Tools.Extensions.Word
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace Word.ContextualMenu.Event.EventSources
  Public Class TablePastedEventSource
    Implements IEventSource, IEventProcessor

    Private ReadOnly _desriptionTag As New WordTableExtension.TagString("*$*$LORVILIN_TablePasted`_#[%£=+@")
    Private ReadOnly _application As Application
    Private ReadOnly _eventDispatcher As IEventDispatcher
    Private ReadOnly _selectionFactory As ExcelLink.SelectionFactory
    Private ReadOnly _notifyClipboardChanged As ClipboardAPI.INotifyClipboardChanged
    ''' <summary>
    ''' Holds the tables tagged at BeforePaste; it is Nothing when no paste is pending, and then
    ''' OnSelectionChanged skips detection.
    ''' </summary>
    Private _tablesBeforePaste As List(Of Table)
    Private _selectionBeforePaste As ExcelLink.ISelection
    Private _lastTablePasted As PastedShapeWrapper.PastedTable

    Sub New(application As Application, eventDispatcher As IEventDispatcher, selectionFactory As ExcelLink.SelectionFactory,
            notifyClipboardChanged As ClipboardAPI.INotifyClipboardChanged)
      _application = application
      _eventDispatcher = eventDispatcher
      _selectionFactory = selectionFactory
      _notifyClipboardChanged = notifyClipboardChanged
    End Sub

    Public Sub Initialize() Implements IEventSource.Initialize, IEventProcessor.Initialize
      _eventDispatcher.Subscribe(Of BeforePaste)(Me)
      _eventDispatcher.Subscribe(Of SelectionChanged)(Me)

      AddHandler _notifyClipboardChanged.ClipboardChanged, AddressOf ForgetLastPastedTable
    End Sub

    Private Sub ForgetLastPastedTable()
      _lastTablePasted = Nothing
    End Sub

    Private Sub OnBeforePaste()
      Dim selection As Selection = _application.ActiveWindow.Selection
      _selectionBeforePaste = _selectionFactory.Create(selection)

      _tablesBeforePaste = selection.Document.GetTables()
      ' Tagging every table present before the paste means any untagged table found afterwards
      ' must be new.
      _tablesBeforePaste.ForEach(Sub(table As Table) table.Tag(_desriptionTag))

      ForgetLastPastedTable()
    End Sub

    Private Sub OnSelectionChanged(selection As Selection)

      ' With no remembered table the null-conditional yields Nothing, which the If treats as
      ' False, so detection runs instead.
      If _lastTablePasted?.IsSelected(selection) Then
        _eventDispatcher.Dispatch(New LastPastedInlineElementSelected(_lastTablePasted))
      Else
        ' Check if a new table is added
        If _tablesBeforePaste Is Nothing Then
          Return
        End If

        Dim afterPasteTables As List(Of Table) = selection.Document.GetTables()
        Dim newPastedTables As List(Of Table) =
            afterPasteTables.Where(Function(newTable As Table) Not newTable.IsTagged(_desriptionTag)).ToList()
        ' For example, three tagged tables before the paste and four afterwards with one untagged
        ' give one candidate; zero or several untagged tables dispatch nothing.
        If newPastedTables.Count = 1 Then
          _lastTablePasted = New PastedShapeWrapper.PastedTable(newPastedTables.First, _selectionBeforePaste)
          _eventDispatcher.Dispatch(New InlineElementPasted(_lastTablePasted))
        End If

        ' Tags are removed and the snapshot is dropped on the first selection change after the
        ' paste, whether or not a table was found, so detection runs once per paste.
        _tablesBeforePaste.ForEach(Sub(table As Table) table.UnTag(_desriptionTag))
        _tablesBeforePaste = Nothing
      End If
    End Sub

    Public Sub Process(e As IEvent) Implements IEventProcessor.Process
      Select Case e.GetType()
        Case GetType(SelectionChanged)
          Dim selectionChanged = CType(e, SelectionChanged)
          OnSelectionChanged(selectionChanged.Selection)
        Case GetType(BeforePaste)
          OnBeforePaste()
        Case Else
          Throw New ArgumentException("e")
      End Select
    End Sub
  End Class
End Namespace
