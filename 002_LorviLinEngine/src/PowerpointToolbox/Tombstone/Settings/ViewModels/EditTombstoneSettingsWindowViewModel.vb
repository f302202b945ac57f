' Backs the tombstone settings window. It loads the editable fields for the selected database, or
' for all of them, through a resettable task monitor, and turns add, rename, reorder, delete and
' required-flag actions into calls on the content provider administration service. Actions
' validate first, report failures through ErrorMessage, and most then call RefreshFields so the
' list is reloaded from the service. Reordering instead moves the row locally and only reports the
' move. SelectedDatabaseComboBoxItem must be set before any load, because the loader and the
' display filter read SelectedDatabase.
Imports LorviLin.Common.Wpf
Imports LorviLin.ContentRepository.FilteringModel
Imports System.Collections.ObjectModel
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Tools.UI.WPF.AsyncTask
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.Tombstone.Settings.ViewModels
    Public Class EditTombstoneSettingsWindowViewModel
        Inherits NotifyPropertyChangedBase

        ''' <summary>
        ''' Editable service names in the order the service returns them. They build the combo items
        ''' and serve as the reference list for the all-databases display filter.
        ''' </summary>
        Private ReadOnly _databaseNames As List(Of String)

        ''' <summary>
        ''' Holds no copy of its own; it reads the monitor's current result. ChangeFieldsOrder moves
        ''' rows inside this collection in place.
        ''' </summary>
        Private ReadOnly Property Fields As ObservableCollection(Of DisplayFieldViewModel)
            Get
                Return FieldsTaskMonitor.Result
            End Get
        End Property

        Public ReadOnly Property FieldsTaskMonitor As ResetableTaskMonitor(Of ObservableCollection(Of ViewModels.DisplayFieldViewModel))

        Public ReadOnly Property DatabaseComboBoxItems As List(Of DatabaseComboBoxItem)

        ''' <summary>
        ''' Shared sentinel for the "all databases" choice. Code elsewhere compares its name to map
        ''' it to a Nothing database, and Tooltip compares it by reference.
        ''' </summary>
        Private Shared ReadOnly AllDatabasesComboBoxItem As DatabaseComboBoxItem = New DatabaseComboBoxItem(Common.Language.Messages.PowerPoint.Tombstone.Settings.AllDatabases)

        Public Property SelectedDatabaseComboBoxItem As DatabaseComboBoxItem
            Get
                Return _selectedDatabaseComboBoxItem
            End Get
            Set
                ' DisplayDatabaseEditionWarning is derived from the selection, so it is re-raised
                ' too. Setting the selection does not reload the fields by itself.
                _selectedDatabaseComboBoxItem = value
                NotifyPropertyChanged(NameOf(SelectedDatabaseComboBoxItem))
                NotifyPropertyChanged(NameOf(DisplayDatabaseEditionWarning))
            End Set
        End Property

        Private ReadOnly Property SelectedDatabase As String
            Get
                Return SelectedDatabaseComboBoxItem.Name
            End Get
        End Property

        Public ReadOnly Property DisplayDatabaseEditionWarning As Boolean
            Get
                ' True whenever a specific database is chosen rather than the sentinel.
                Return SelectedDatabaseComboBoxItem.Name <> AllDatabasesComboBoxItem.Name
            End Get
        End Property

        Public Property AddField As AddFieldViewModel
            Get
                Return Me._addField
            End Get
            Set
                Me._addField = Value
                NotifyPropertyChanged(NameOf(AddField))
                NotifyPropertyChanged(NameOf(AddButtonEnabled))
                NotifyPropertyChanged(NameOf(AddFieldVisible))
            End Set
        End Property

        Public ReadOnly Property HasSeveralDatabases As Boolean

        Public ReadOnly Property AddButtonEnabled As Boolean
            Get
                ' Adding is allowed only while no add form is open and the last load succeeded.
                ' The monitor's completion callback re-raises this property.
                Return AddField Is Nothing AndAlso FieldsTaskMonitor.IsSuccessfullyCompleted
            End Get
        End Property

        Public ReadOnly Property AddFieldVisible As Boolean
            Get
                Return Me.AddField IsNot Nothing
            End Get
        End Property

        Public Property ErrorMessage As String
            Get
                Return _errorMessage
            End Get
            Set
                _errorMessage = Value
                NotifyPropertyChanged(NameOf(ErrorMessage))
                NotifyPropertyChanged(NameOf(IsErrorVisible))
            End Set
        End Property

        Public ReadOnly Property IsErrorVisible As Boolean
            Get
                ' Actions clear the error by passing an empty string, which hides it here.
                Return Not String.IsNullOrEmpty(ErrorMessage)
            End Get
        End Property

        Public Shared ReadOnly Property Title As String = Common.Language.Messages.PowerPoint.Tombstone.Settings.SettingsWindowTitle
        Public Shared ReadOnly Property IsRequiredContent As String = Common.Language.Messages.PowerPoint.Tombstone.Settings.IsRequired
        Public Shared ReadOnly Property AddButtonContent As String = Common.Language.Messages.PowerPoint.Tombstone.Settings.AddField
        Public Shared ReadOnly Property FiltersWaitToolTip As String = Common.Language.Messages.PowerPoint.Tombstone.FiltersWaitToolTip
        Public Shared ReadOnly Property DatabaseEditionWarning As String = Common.Language.Messages.PowerPoint.Tombstone.Settings.DatabaseEditionWarning

        Friend Sub New(centerWindowVertically As Action)
            ' The first callback copies the monitor's error text into ErrorMessage. The second
            ' re-raises AddButtonEnabled, which depends on IsSuccessfullyCompleted. It then queues
            ' centerWindowVertically at ContextIdle priority without awaiting it, so the window is
            ' re-centred after the new rows are laid out.
            Me._FieldsTaskMonitor = TaskMonitorFactory.BuildResetable(Of ObservableCollection(Of DisplayFieldViewModel))(
                      AddressOf GetFilterFieldsAsync,
                      False,
                      Nothing,
                      Sub()
                          UpdateErrorMessage(FieldsTaskMonitor.ErrorMessage)
                      End Sub,
                  Sub()
                      NotifyPropertyChanged(NameOf(AddButtonEnabled))
                      Engine.Instance.MainThreadDispatcher.InvokeAsync(centerWindowVertically, Windows.Threading.DispatcherPriority.ContextIdle).FireAndForget
                  End Sub)

            Me._databaseNames = TombstoneServiceProvider.Instance.ContentProviderService.GetEditableServiceNames()
            ' For example, two editable names give True and one name gives False.
            Me._HasSeveralDatabases = Me._databaseNames.Count > 1
            Me._DatabaseComboBoxItems = Me._databaseNames.Select(Function(name As String) As DatabaseComboBoxItem
                                                                     Return New DatabaseComboBoxItem(name)
                                                                 End Function).ToList()
            ' The sentinel goes first, so the list has one more item than there are names. For
            ' example, ["A","B"] becomes [All, A, B].
            DatabaseComboBoxItems.Insert(0, AllDatabasesComboBoxItem)
            ' Must come before RefreshFields. With no selection, SelectedDatabase would
            ' dereference Nothing when the loader runs.
            SelectedDatabaseComboBoxItem = AllDatabasesComboBoxItem
            RefreshFields()
        End Sub

        Friend Sub AddUserInputFormForNewField()
            ' Setting AddField shows the form and disables the add button through the setter's
            ' notifications.
            AddField = New AddFieldViewModel()
        End Sub

        Friend Sub PersistAddedField()
            ' The all-databases choice is passed to the service as Nothing; any other choice
            ' passes its own name.
            Dim databaseName = If(SelectedDatabase = AllDatabasesComboBoxItem.Name, Nothing, SelectedDatabase)
            ' A blank name just closes the form with no error. If CheckFriendlyName fails, the
            ' form stays open with the error shown and nothing is reloaded.
            If String.IsNullOrWhiteSpace(AddField.FriendlyName) Then
                AddField = Nothing
            ElseIf CheckFriendlyName(AddField.FriendlyName, AddField.SelectedType, databaseName) Then
                Try
                    CType(TombstoneServiceProvider.Instance.ContentProviderService,
                          ContentRepository.Tombstone.Services.IContentProviderAdministrationService).AddNewField(
                        AddField.FriendlyName,
                        AddField.SelectedType,
                        AddField.IsRequired,
                        databaseName)
                    UpdateErrorMessage("")
                Catch ex As Exception
                    Common.Logging.Log.Fatal("Error while adding new tombstone field in db", ex)
                    UpdateErrorMessage(Common.Language.Messages.PowerPoint.Tombstone.Settings.AddFailed)
                End Try
                ' The form closes and the list reloads whether the add succeeded or threw.
                AddField = Nothing
                RefreshFields()
            End If
        End Sub

        Friend Sub RenameField(displayFieldViewModel As DisplayFieldViewModel)
            Dim databaseName = If(SelectedDatabase = AllDatabasesComboBoxItem.Name, Nothing, SelectedDatabase)
            ' The prompt is pre-filled with every trailing '*' removed, for example "Client**"
            ' becomes "Client". Cancelling the InputBox returns an empty string, which leaves the
            ' method without a change.
            Dim newFriendlyName As String = InputBox(Common.Language.Messages.PowerPoint.Tombstone.Settings.EditFieldNameMessage,
                                                     Common.Language.Messages.PowerPoint.Tombstone.Settings.EditFieldNameTitle,
                                                     displayFieldViewModel.FriendlyName.TrimEnd("*"c))
            If String.IsNullOrEmpty(newFriendlyName) Then
                Return
            End If

            ' Validation uses the existing field's type, since renaming keeps the type.
            If Not CheckFriendlyName(newFriendlyName, displayFieldViewModel.Field.Type, databaseName) Then
                Return
            End If

            ' This compares with the untrimmed displayed name. So "Client*" shown and "Client"
            ' entered are not equal, and the edit goes ahead.
            Dim fieldTextCheck = displayFieldViewModel.FriendlyName
            If fieldTextCheck = newFriendlyName Then
                Return
            End If
            Try
                ' The current IsRequired value is sent unchanged, so only the name is edited.
                CType(TombstoneServiceProvider.Instance.ContentProviderService,
                      ContentRepository.Tombstone.Services.IContentProviderAdministrationService).EditField(displayFieldViewModel.Field, newFriendlyName, displayFieldViewModel.IsRequired, databaseName)
                UpdateErrorMessage("")
            Catch ex As Exception
                Common.Logging.Log.Fatal("Error while renaming tombstone field in db", ex)
                UpdateErrorMessage(Common.Language.Messages.PowerPoint.Tombstone.Settings.EditFailed)
            End Try

            RefreshFields()
        End Sub

        ''' <summary>
        ''' Checks run in this order: blank, leading single quote, more than 40 characters, then a
        ''' name conflict in the service. The first failure sets ErrorMessage and returns False. A
        ''' 41-character name, for example, stops at the length check with the message formatted for
        ''' 40. On success the old error is left in place, and callers clear it once the service
        ''' call succeeds.
        ''' </summary>
        Private Function CheckFriendlyName(name As String, type As FieldType, databaseName As String) As Boolean
            If String.IsNullOrWhiteSpace(name) Then
                UpdateErrorMessage(Common.Language.Messages.PowerPoint.Tombstone.Settings.FriendlyNameCannotBeEmpty)
                Return False
            End If

            If name.StartsWith("'") Then
                UpdateErrorMessage(Common.Language.Messages.PowerPoint.Tombstone.Settings.FriendlyNameCannotStartWithSingleQuote)
                Return False
            End If

            If name.Length > 40 Then
                UpdateErrorMessage(String.Format(Common.Language.Messages.Instance.Common.InputCantExceedNChars, 40))
                Return False
            End If

            ' Uses the read-write service interface. Item1 flags a conflict, and Item2 is appended
            ' to the shown message.
            Dim conflictingCheck = CType(TombstoneServiceProvider.Instance.ContentProviderService,
                                         ContentRepository.Tombstone.Services.IContentProviderReadWriteService) _
                     .HasConflictingField(New FieldID(name, type), databaseName)
            If conflictingCheck.Item1 Then
                UpdateErrorMessage(Common.Language.Messages.PowerPoint.Tombstone.Settings.FriendlyNameAlreadyExists + conflictingCheck.Item2)
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Only the local collection is reordered; no reload follows. For example, [A,B,C] with C
        ''' moved up becomes [A,C,B] at index 1, so FireMoveField(C, A, db) is sent. A field that
        ''' ends up first sends Nothing as its predecessor. When Move reports no change, the service
        ''' is not called.
        ''' </summary>
        Friend Sub ChangeFieldsOrder(displayFieldViewModel As DisplayFieldViewModel, moveTowardsEnd As Boolean)
            Try
                If Not Fields.Move(displayFieldViewModel, moveTowardsEnd, False) Then
                    Return
                End If

                Dim index = Fields.IndexOf(displayFieldViewModel)
                Dim databaseName = If(SelectedDatabase = AllDatabasesComboBoxItem.Name, Nothing, SelectedDatabase)
                Dim previousColumn = If(index = 0, Nothing, Fields.Item(index - 1).Field)
                CType(TombstoneServiceProvider.Instance.ContentProviderService,
                      ContentRepository.Tombstone.Services.IContentProviderAdministrationService) _
                    .FireMoveField(displayFieldViewModel.Field, previousColumn, databaseName)
            Catch ex As Exception
                Common.Logging.Log.Fatal("Error while reordering tombstone fields in db", ex)
                UpdateErrorMessage(Common.Language.Messages.PowerPoint.Tombstone.Settings.UpdatePositionFail)
            End Try
        End Sub

        Friend Sub Delete(displayFieldViewModel As DisplayFieldViewModel)
            ' The style flags are combined by addition. Only Ok deletes; Cancel or closing the box
            ' leaves the field untouched.
            Dim res As MsgBoxResult = Common.UserDialog.ShowMsgBox(
                Common.Language.Messages.PowerPoint.Tombstone.Settings.DeleteFieldNameMessage,
                MsgBoxStyle.MsgBoxSetForeground + MsgBoxStyle.OkCancel + MsgBoxStyle.Critical + MsgBoxStyle.Question,
                Common.Language.Messages.PowerPoint.Tombstone.Settings.DeleteFieldNameTitle)
            If res = MsgBoxResult.Ok Then
                DeleteField(displayFieldViewModel)
            End If
        End Sub

        ''' <summary>
        ''' The list reloads after the attempt whether or not the deletion threw.
        ''' </summary>
        Private Sub DeleteField(displayFieldViewModel As DisplayFieldViewModel)
            Try
                Dim databaseName = If(SelectedDatabase = AllDatabasesComboBoxItem.Name, Nothing, SelectedDatabase)
                CType(TombstoneServiceProvider.Instance.ContentProviderService,
                      ContentRepository.Tombstone.Services.IContentProviderAdministrationService) _
                    .DeleteField(displayFieldViewModel.Field, databaseName)
                UpdateErrorMessage("")
            Catch ex As Exception
                Common.Logging.Log.Fatal("Error while deleting tombstone field in db", ex)
                UpdateErrorMessage(Common.Language.Messages.PowerPoint.Tombstone.Settings.DeleteFailed)
            End Try
            RefreshFields()
        End Sub

        ''' <summary>
        ''' Reuses EditField with the displayed friendly name and the new flag. No reload follows,
        ''' so the row keeps its own IsRequired value.
        ''' </summary>
        Public Sub ChangeIsRequired(displayFieldViewModel As DisplayFieldViewModel, isRequired As Boolean)
            Try
                Dim databaseName = If(SelectedDatabase = AllDatabasesComboBoxItem.Name, Nothing, SelectedDatabase)
                CType(TombstoneServiceProvider.Instance.ContentProviderService,
                      ContentRepository.Tombstone.Services.IContentProviderAdministrationService).EditField(
                          displayFieldViewModel.Field,
                          displayFieldViewModel.FriendlyName,
                          isRequired,
                          databaseName)
                UpdateErrorMessage("")
            Catch ex As Exception
                Common.Logging.Log.Fatal("Error while editing tombstone field IsRequired in db", ex)
                UpdateErrorMessage(Common.Language.Messages.PowerPoint.Tombstone.Settings.EditFailed)
            End Try
        End Sub

        Private Sub UpdateErrorMessage(msg As String)
            Me.ErrorMessage = msg
        End Sub

        Public Sub RefreshFields()
            ' Restarts the load. Until it completes successfully, AddButtonEnabled is False and
            ' Fields holds whatever the monitor exposes.
            Me.FieldsTaskMonitor.ResetAndStartTask()
        End Sub

        ''' <summary>
        ''' The continuation turns the ordered filter list into rows for the chosen database, with
        ''' Nothing meaning the all-databases choice.
        ''' </summary>
        Private Function GetFilterFieldsAsync() As Threading.Tasks.Task(Of ObservableCollection(Of DisplayFieldViewModel))
            Dim databaseName = If(SelectedDatabase = AllDatabasesComboBoxItem.Name, Nothing, SelectedDatabase)
            Return TombstoneToolBox.GetOrderedFiltersAndContinueWithAsync(
                Function(filters As List(Of IFilter)) Me.BuildDisplayedFieldViewModels(filters),
                Nothing,
                databaseName)
        End Function

        Private Function BuildDisplayedFieldViewModels(filters As List(Of IFilter)) As ObservableCollection(Of DisplayFieldViewModel)
            ' Keeps the service's order and drops the filters that ShouldDisplayFilter rejects.
            Return filters.
                Where(AddressOf ShouldDisplayFilter).
                Select(Function(filter) As DisplayFieldViewModel
                           Return New DisplayFieldViewModel(filter.Field)
                       End Function).
                ToObservableCollection()
        End Function

        ''' <summary>
        ''' A field is shown only if it is editable. Under the all-databases choice, its database
        ''' list must equal the editable names element by element, in the same order. For example,
        ''' with names [A,B], a field on [A,B] is shown, while one on [B,A] or [A] is hidden. Under
        ''' a specific database it only needs to contain that name.
        ''' </summary>
        Private Function ShouldDisplayFilter(filter As IFilter) As Boolean
            Return filter.Field.IsEditable AndAlso
                  If(SelectedDatabase = AllDatabasesComboBoxItem.Name,
                     filter.Field.Databases.SequenceEqual(Me._databaseNames),
                     filter.Field.Databases.Contains(SelectedDatabase))
        End Function

        ''' <summary>
        ''' Backing fields for the notifying properties above. Write through those properties so the
        ''' dependent notifications fire.
        ''' </summary>
        Private _selectedDatabaseComboBoxItem As DatabaseComboBoxItem

        Private _addField As AddFieldViewModel

        Private _errorMessage As String

        ''' <summary>
        ''' Tooltip tests identity with the shared sentinel. Any other instance, even one with the
        ''' same name, gets the edition-warning tooltip.
        ''' </summary>
        Public Class DatabaseComboBoxItem
            Public Sub New(name As String)
                Me.Name = name
            End Sub

            Public Property Name As String

            Public ReadOnly Property Tooltip As String
                Get
                    Return If(Me Is AllDatabasesComboBoxItem,
                              Common.Language.Messages.PowerPoint.Tombstone.Settings.AllDatabasesTooltip,
                              Common.Language.Messages.PowerPoint.Tombstone.Settings.DatabaseEditionWarning)
                End Get
            End Property
        End Class
    End Class
End Namespace
