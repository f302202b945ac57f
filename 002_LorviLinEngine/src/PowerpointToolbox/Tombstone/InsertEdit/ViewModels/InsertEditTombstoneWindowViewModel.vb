' Drives the insert/edit tombstone dialog. It loads the ordered filters asynchronously and turns
' each filter shown for the selected database into a field view model. Field view models report
' validation changes back through IValidationListener, and the window view model turns these into
' one error message, HasError and OK-button state. Passing original metadata to the constructor
' switches it to edit mode, and those values seed the fields. When the Database field offers
' several choices, changing it snapshots every current value and reloads the fields, so the
' rebuilt fields start from that snapshot.
Option Explicit On
Option Strict On

Imports System.Collections.ObjectModel
Imports System.Threading
Imports LorviLin.Common
Imports LorviLin.ContentRepository.FilteringModel
Imports LorviLin.Engine.PowerpointToolbox.Tombstone.InsertEdit.ValidationRules
Imports LorviLin.Engine.Tools.UI.WPF.AsyncTask
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language

Namespace PowerpointToolbox.Tombstone.InsertEdit.ViewModels
Public Class InsertEditTombstoneWindowViewModel
    Inherits Wpf.NotifyPropertyChangedBase
    Implements IValidationListener

    ''' <summary>
    ''' An empty or whitespace message means no error. It is filled either from a field's
    ''' ValidationDescription or from the load failure message.
    ''' </summary>
    Private _errorMessage As String
    Private _replaceShapeBySelection As Boolean
    Private _shapesAreGrouped As Boolean
    Private ReadOnly _shapeRange As Microsoft.Office.Interop.PowerPoint.ShapeRange
    ''' <summary>
    ''' Snapshot taken just before a reload. In GetValueOf it takes precedence over the original
    ''' metadata. It is only replaced, never cleared, so it also applies to every later reload.
    ''' </summary>
    Private _previousValues As Dictionary(Of String, Object)
    ''' <summary>
    ''' Set by the ReplaceShapeBySelection setter to the shape grouped from the selection. It stays
    ''' Nothing when grouping yields no shape.
    ''' </summary>
    Friend Shape As Microsoft.Office.Interop.PowerPoint.Shape

    ''' <summary>
    ''' Field view models call this with themselves as sender. The OK button and a successful load
    ''' call it with Nothing, which falls through to the first invalid field.
    ''' </summary>
    Sub RefreshErrorMessageAndNotify(sender As BaseInsertEditViewModel) Implements IValidationListener.RefreshErrorMessageAndNotify
        RefreshValidationErrorMessage(sender)
        NotifyValidationStateChanged()
    End Sub

#Region "Validation Logic"

    Private Sub NotifyValidationStateChanged()
        NotifyPropertyChanged("OkButtonEnabled")
        NotifyPropertyChanged("HasError")
        NotifyPropertyChanged("ErrorMessage")
    End Sub

    ''' <summary>
    ''' Priority: the sender's own description if the sender is invalid, otherwise the first invalid
    ''' field in collection order, otherwise empty. Example: fields A and B are both invalid and the
    ''' sender is B, so B's message is shown; with a Nothing sender, A's message is shown. This
    ''' reads FilterFieldsTaskMonitor.Result, so it relies on a completed load.
    ''' </summary>
    Private Sub RefreshValidationErrorMessage(sender As BaseInsertEditViewModel)

        Dim filterViewModels = FilterFieldsTaskMonitor.Result
        Dim unvalidFieldViewModels = filterViewModels.Where(Function(filterViewModel) Not filterViewModel.IsInputValid()).ToArray()


        If unvalidFieldViewModels.Contains(sender) Then
            _errorMessage = sender.ValidationDescription
        ElseIf unvalidFieldViewModels.Any() Then
            _errorMessage = unvalidFieldViewModels.First().ValidationDescription
        Else
            _errorMessage = ""
        End If

    End Sub

#End Region

#Region "Binding"

    Public ReadOnly Property FilterFieldsTaskMonitor As Tools.UI.WPF.AsyncTask.ResetableTaskMonitor(Of ObservableCollection(Of BaseInsertEditViewModel))

    Public ReadOnly Property FiltersWaitToolTip As String = Language.Messages.PowerPoint.Tombstone.FiltersWaitToolTip

    Public ReadOnly Property HasError As Boolean
        Get
            Return Not String.IsNullOrWhiteSpace(_errorMessage)
        End Get
    End Property

    ''' <summary>
    ''' Stays disabled while fields are loading and after a failed load, because failure also sets
    ''' the error message.
    ''' </summary>
    Public ReadOnly Property OkButtonEnabled As Boolean
        Get
            Return FilterFieldsTaskMonitor.IsSuccessfullyCompleted AndAlso Not HasError
        End Get
    End Property

    Public ReadOnly Property ErrorMessage As String
        Get
            Return _errorMessage
        End Get
    End Property

    Public ReadOnly Property Title As String
        Get

            If EditMode Then
                Return Language.Messages.PowerPoint.Tombstone.Edition.EditWindowTitle
            Else
                Return Language.Messages.PowerPoint.Tombstone.InsertInDb.InsertWindowTitle
            End If

        End Get
    End Property

    ''' <summary>
    ''' True only when the three-argument constructor received non-null metadata.
    ''' </summary>
    Public ReadOnly Property EditMode As Boolean
        Get
            Return _originalMetadata IsNot Nothing
        End Get
    End Property


    Public ReadOnly Property UseNewShape As String = Language.Messages.PowerPoint.Tombstone.InsertInDb.UseNewShape

    ''' <summary>
    ''' On True, the range is grouped at most once and the grouped shape is kept. If no shape comes
    ''' back, AllowReplaceShapeBySelection is switched off and notified, and the flag stays False.
    ''' On False, only the flag is cleared, so Shape and the grouped state are reused if the user
    ''' re-enables it.
    ''' </summary>
    Public Property ReplaceShapeBySelection As Boolean
        Get
            Return _replaceShapeBySelection
        End Get
        Set(value As Boolean)

            If value Then
                If Not _shapesAreGrouped Then
                    Shape = InsertEditTombstone.TryGetGroupedShapeIfMultipleShapes(_shapeRange)
                End If

                If Shape IsNot Nothing Then
                    _shapesAreGrouped = True
                    _replaceShapeBySelection = value
                Else
                    AllowReplaceShapeBySelection = False
                    Me.NotifyPropertyChanged(NameOf(AllowReplaceShapeBySelection))
                End If
            Else
                _replaceShapeBySelection = value
            End If

        End Set
    End Property

    Public Property AllowReplaceShapeBySelection As Boolean

    ''' <summary>
    ''' The monitor runs GetFieldsAsync with the success and failure callbacks, and loading starts
    ''' at once from the constructor.
    ''' </summary>
    Friend Sub New(centerWindowVertically As Action)
        _FilterFieldsTaskMonitor = TaskMonitorFactory.BuildResetable(Of System.Collections.ObjectModel.ObservableCollection(Of BaseInsertEditViewModel))(AddressOf GetFieldsAsync, False, Sub() OnGetFieldsAsyncSuccess(centerWindowVertically), AddressOf OnGetFieldsAsyncFailure, Nothing)
        FilterFieldsTaskMonitor.ResetAndStartTask()
    End Sub

    ''' <summary>
    ''' Shows the load error as the validation message, which makes HasError true and keeps OK
    ''' disabled.
    ''' </summary>
    Private Sub OnGetFieldsAsyncFailure()
        _errorMessage = FilterFieldsTaskMonitor.ErrorMessage
        NotifyValidationStateChanged()
    End Sub

    Private Sub OnGetFieldsAsyncSuccess(centerWindowVertically As Action)
        RefreshErrorMessageAndNotify(Nothing)

        ' Center the window on the owner when the available size to draw the InsertEditDataGrid
        '(which is the reference to center the window) is updated by the binding done in xaml
        Engine.Instance.MainThreadDispatcher.InvokeAsync(centerWindowVertically, System.Windows.Threading.DispatcherPriority.ContextIdle).FireAndForget(Nothing)

    End Sub

    ''' <summary>
    ''' Replacing the shape is offered only when the range holds at least one shape.
    ''' </summary>
    Sub New(centerWindowVertically As Action, originalMetadata As Dictionary(Of String, Object), shapeRange As Microsoft.Office.Interop.PowerPoint.ShapeRange)
        Me.New(centerWindowVertically)
        _originalMetadata = originalMetadata
        _shapeRange = shapeRange
        AllowReplaceShapeBySelection = shapeRange IsNot Nothing AndAlso shapeRange.Count > 0
    End Sub

#End Region


    Private Function GetFieldsAsync() As Threading.Tasks.Task(Of System.Collections.ObjectModel.ObservableCollection(Of BaseInsertEditViewModel))
        Return TombstoneToolBox.GetOrderedFiltersAndContinueWithAsync(Of ObservableCollection(Of BaseInsertEditViewModel))(AddressOf BuildViewModels, Nothing, Nothing)
    End Function

    Private Function BuildViewModels(filters As List(Of IFilter)) As ObservableCollection(Of BaseInsertEditViewModel)

        ' The database name is resolved once per load, before filtering, using the snapshot or the
        ' original value.
        Dim databaseName = GetSelectedDatabaseName()

        ' Only show filters for one single database
        Dim filteredFilters = filters.Where(Function(filter) ShouldBeDisplayed(filter, databaseName))

        Return filteredFilters.Select(AddressOf BuildInsertEditViewModel).ToObservableCollection

    End Function

    ''' <summary>
    ''' The Database field is always shown. Any other field must be editable, a database name must
    ''' be known, and the field must list that database. Example: databaseName is Nothing, so only
    ''' the Database field appears.
    ''' </summary>
    Private Shared Function ShouldBeDisplayed(filter As IFilter, databaseName As String) As Boolean

        Dim field = filter.Field

        Return (field.Name = "Database" _
                OrElse (databaseName IsNot Nothing AndAlso field.IsEditable AndAlso field.Databases.Contains(databaseName)))

    End Function

    ''' <summary>
    ''' A single editable service wins outright. Otherwise the Database field's current or original
    ''' value is used.
    ''' </summary>
    Private Function GetSelectedDatabaseName() As String

        Dim dataBases = TombstoneServiceProvider.Instance.ContentProviderService.GetEditableServiceNames()

        If dataBases.Count = 1 Then
            Return dataBases.Single()
        Else
            Return CStr(Me.GetValueOf("Database"))
        End If

    End Function

    Private Function BuildInsertEditViewModel(filter As IFilter) As BaseInsertEditViewModel

        ' The DirectCasts assume the Database filter has ConstrainedTextPossibleValues and that
        ' its view model is a ConstrainedTextViewModel; anything else throws InvalidCastException.
        ' Only a Database field with more than one choice gets the reload handler.
        Dim mustAddPropertyChangedHandler = (filter.Field.Name = "Database" AndAlso DirectCast(filter.PossibleValues, LorviLin.ContentRepository.Tombstone.PossibleValues.ConstrainedTextPossibleValues).Values.Count > 1)
        Dim singleChoiceDatabase = filter.Field.Name = "Database" AndAlso DirectCast(filter.PossibleValues, LorviLin.ContentRepository.Tombstone.PossibleValues.ConstrainedTextPossibleValues).Values.Count = 1
        Dim newViewModel = InsertEditViewModelFactory.Build(filter, Me, GetValueOf(filter.Field.Name), GetIsEditable(filter), Not singleChoiceDatabase, GetAllowAdd(filter), mustAddPropertyChangedHandler)
        If mustAddPropertyChangedHandler Then
            AddHandler DirectCast(newViewModel, ConstrainedTextViewModel).PropertyChanged, AddressOf DatabaseNameChanged
        End If

        Return newViewModel

    End Function

    ''' <summary>
    ''' Reacts to any property change on the Database view model. It snapshots all current values
    ''' before restarting, so input in other fields survives the rebuild through GetValueOf.
    ''' </summary>
    Private Sub DatabaseNameChanged(sender As Object, eventArgs As ComponentModel.PropertyChangedEventArgs)
        _previousValues = GetMetadataDictionnary()
        FilterFieldsTaskMonitor.ResetAndStartTask()
    End Sub

    ''' <summary>
    ''' The Database field can only pick existing choices. Every other field may add values.
    ''' </summary>
    Private Shared Function GetAllowAdd(filter As IFilter) As Boolean

        Return filter.Field.Name <> "Database"

    End Function

    ''' <summary>
    ''' The Database field can be edited when inserting even if it is not marked editable. When
    ''' editing, it follows IsEditable.
    ''' </summary>
    Private Function GetIsEditable(filter As IFilter) As Boolean
        Return filter.Field.IsEditable OrElse (filter.Field.Name = "Database" AndAlso Not EditMode)
    End Function

    ''' <summary>
    ''' The snapshot wins whenever it contains the key, even if its value is Nothing. A Nothing
    ''' snapshot makes the condition false.
    ''' </summary>
    Private Function GetValueOf(fieldName As String) As Object

        'take the latest modified value if exists, otherwise take the original value
        If _previousValues?.ContainsKey(fieldName) Then
            Return _previousValues(fieldName)
        Else
            Return GetInitialValueOf(fieldName)
        End If

    End Function

    ''' <summary>
    ''' A missing key, or no metadata at all in insert mode, yields Nothing.
    ''' </summary>
    Private Function GetInitialValueOf(fieldName As String) As Object

        Dim originalValue As Object = Nothing
        _originalMetadata?.TryGetValue(fieldName, originalValue)
        Return originalValue

    End Function

    ''' <summary>
    ''' Keyed by FieldName, so duplicate field names make ToDictionary throw ArgumentException. It
    ''' needs a completed load.
    ''' </summary>
    Public Function GetMetadataDictionnary() As Dictionary(Of String, Object)
        Return FilterFieldsTaskMonitor.Result.ToDictionary(Function(filterViewModel) filterViewModel.FieldName, Function(filterViewModel) filterViewModel.Value)
    End Function

    Private ReadOnly _originalMetadata As Dictionary(Of String, Object)

End Class
End Namespace
