' A WPF panel, hosted in a Word custom task pane, for editing the auto-fill options held in an
' AutoFillOptionSet: creating options and occurrences from the current Word selection, grouping,
' reordering, renaming, deleting, attaching choices and saving the template. The tree view is
' always rebuilt from the option set's list order by RefreshTreeView. Selecting a node sets either
' _selectedOccurrence or SelectedAutoFillOption, and that setter raises change notifications for
' the computed *Enabled properties that the bound controls read. Each edit handler changes the
' option set first, then rebuilds the tree, and usually reselects the edited node by its header
' text.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools

Namespace WordToolbox.Template
<System.Reflection.Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
Partial Public Class IntegratorPanel
    Inherits System.Windows.Controls.UserControl
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' The shared model: every edit goes through it, and the tree's layout follows the order of its
    ''' AutoFillOptions list.
    ''' </summary>
    Private ReadOnly _optionSet As AutoFillOptionSet
    ''' <summary>
    ''' The pane that hosts this control; Grid_Loaded hides it when the document is read-only.
    ''' </summary>
    Private ReadOnly _customTaskPane As Microsoft.Office.Tools.CustomTaskPane

    ''' <summary>
    ''' Field assignment comes first because SetupGroupComboBox and RefreshTreeView read _optionSet.
    ''' Both also use named controls, so they must run after InitializeComponent.
    ''' </summary>
    Public Sub New(optionSet As AutoFillOptionSet, customTaskPane As Microsoft.Office.Tools.CustomTaskPane)
        _optionSet = optionSet
        _customTaskPane = customTaskPane
        InitializeComponent()
        ' The combo holds localized labels, not enum values; the AutoFillOptionNewType setter maps
        ' a chosen label back to the enum by comparing text.
        AFOptionTypeComboBox.Items.Add(Messages.Instance.Word.Template.AutoDoc.BoolType)
        AFOptionTypeComboBox.Items.Add(Messages.Instance.Word.Template.AutoDoc.SingleChoiceType)
        AFOptionTypeComboBox.Items.Add(Messages.Instance.Word.Template.AutoDoc.TextType)
        SetupGroupComboBox()
        RefreshTreeView()
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Property names are passed as plain strings, so renaming a bound property also means updating
    ''' every string that names it.
    ''' </summary>
    Private Sub NotifyPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Holds the Tag of a selected occurrence node as (option Id, occurrence Id). When the tree
    ''' handler sets it, SelectedAutoFillOption is Nothing; when both are Nothing but a node is
    ''' selected, that node is a group header.
    ''' </summary>
    Private _selectedOccurrence As Tuple(Of String, String)

    Private _selectedAutoFillOption As AutoFillOption

    ''' <summary>
    ''' The setter clears the creation panel on every change. With Nothing while an occurrence is
    ''' held, it selects that occurrence in the document. It then raises notifications for the
    ''' dependent getters, because those compute their values and raise no events of their own.
    ''' </summary>
    Public Property SelectedAutoFillOption As AutoFillOption
        Get
            Return _selectedAutoFillOption
        End Get
        Set(value As AutoFillOption)
            _selectedAutoFillOption = value
            ClearOptionCreationPanel()
            If _selectedAutoFillOption IsNot Nothing Then
                If _selectedAutoFillOption.Group = String.Empty Then
                    AFOptionGroupComboBox.Text = Nothing
                End If
            ElseIf _selectedOccurrence IsNot Nothing Then
                _optionSet.SelectOccurrence(_selectedOccurrence.Item2)
            End If
            ' Any new property whose value depends on the selection must be added to this list, or
            ' its bound control will not refresh.
            NotifyPropertyChanged("SelectedAutoFillOption")
            NotifyPropertyChanged("OptionOrOccurrenceIsSelected")
            NotifyPropertyChanged("AddChoiceButtonEnabled")
            NotifyPropertyChanged("AutoFillChoiceNewIdEnabled")
            NotifyPropertyChanged("ResetChoiceButtonEnabled")
            NotifyPropertyChanged("AddOccurrenceButtonEnabled")
            NotifyPropertyChanged("AutoFillOptionRenameButtonEnabled")
            NotifyPropertyChanged("OptionEditorGroupEnabled")
            NotifyPropertyChanged("AutoFillOptionReorderUpButtonEnabled")
            NotifyPropertyChanged("AutoFillOptionReorderDownButtonEnabled")
            NotifyPropertyChanged("AutoFillOptionDeleteButtonEnabled")
            NotifyPropertyChanged("ChoiceEditorGroupEnabled")
            NotifyPropertyChanged("EditChoiceName")
        End Set
    End Property

    Public ReadOnly Property AutoFillOptions As ObjectModel.ObservableCollection(Of AutoFillOption)
        Get
            ' A new copy is built on each read, so changes to the returned collection do not reach
            ' the option set. Bindings see new data only when "AutoFillOptions" is raised.
            Return New ObjectModel.ObservableCollection(Of AutoFillOption)(_optionSet.AutoFillOptions)
        End Get
    End Property

    Private _AutoFillOptionNewId As String

    ''' <summary>
    ''' The new id also decides AddOptionButtonEnabled, which is why both names are raised.
    ''' </summary>
    Public Property AutoFillOptionNewId As String
        Get
            Return _AutoFillOptionNewId
        End Get
        Set(value As String)
            _AutoFillOptionNewId = value
            NotifyPropertyChanged("AutoFillOptionNewId")
            NotifyPropertyChanged("AddOptionButtonEnabled")
        End Set
    End Property

    Private _AutoFillOptionNewType As AutoFillOptionType

    ''' <summary>
    ''' A string facade over the enum for the combo binding. Any unmatched text, including "", maps
    ''' to Text. So ClearOptionCreationPanel resets the type to Text, and the getter then returns
    ''' the Text label.
    ''' </summary>
    Public Property AutoFillOptionNewType As String
        Get
            Return GetAutoFillOptionTypeName(_AutoFillOptionNewType)
        End Get
        Set(value As String)
            Select Case value
                Case Messages.Instance.Word.Template.AutoDoc.BoolType
                    _AutoFillOptionNewType = AutoFillOptionType.[Bool]
                Case Messages.Instance.Word.Template.AutoDoc.SingleChoiceType
                    _AutoFillOptionNewType = AutoFillOptionType.SingleChoice
                Case Messages.Instance.Word.Template.AutoDoc.TextType
                    _AutoFillOptionNewType = AutoFillOptionType.Text
                Case Else
                    _AutoFillOptionNewType = AutoFillOptionType.Text
            End Select
            NotifyPropertyChanged("AutoFillOptionNewType")
        End Set
    End Property

    ''' <summary>
    ''' The inverse of the setter's mapping; an enum value outside the three cases yields an empty
    ''' string.
    ''' </summary>
    Private Function GetAutoFillOptionTypeName(type As AutoFillOptionType) As String
        Select Case type
            Case AutoFillOptionType.Bool
                Return Messages.Instance.Word.Template.AutoDoc.BoolType
            Case AutoFillOptionType.SingleChoice
                Return Messages.Instance.Word.Template.AutoDoc.SingleChoiceType
            Case AutoFillOptionType.Text
                Return Messages.Instance.Word.Template.AutoDoc.TextType
            Case Else
                Return String.Empty
        End Select
    End Function

    Private _AutoFillGroups As ObjectModel.ObservableCollection(Of String)

    ''' <summary>
    ''' The setter raises no notification; SetupGroupComboBox and the rename handler raise
    ''' "AutoFillGroups" themselves after changing it.
    ''' </summary>
    Public Property AutoFillGroups As ObjectModel.ObservableCollection(Of String)
        Get
            Return _AutoFillGroups
        End Get
        Set(value As ObjectModel.ObservableCollection(Of String))
            _AutoFillGroups = value
        End Set
    End Property

    Private _AutoFillChoiceNewId As String

    Public Property AutoFillChoiceNewId As String
        Get
            Return _AutoFillChoiceNewId
        End Get
        Set(value As String)
            _AutoFillChoiceNewId = value
            NotifyPropertyChanged("AutoFillChoiceNewId")
            NotifyPropertyChanged("AddChoiceButtonEnabled")
        End Set
    End Property

    Public ReadOnly Property EditChoiceName As String
        Get
            ' Empty when nothing is selected; otherwise the ChoiceFor format filled with the
            ' option's name and the label of its type.
            Return If(_selectedAutoFillOption Is Nothing, String.Empty, String.Format(Messages.Instance.Word.Template.AutoDoc.ChoiceFor, _selectedAutoFillOption.Name, GetAutoFillOptionTypeName(_selectedAutoFillOption.Type)))
        End Get
    End Property

    ''' <summary>
    ''' For an option with no group, Up is allowed unless it is first in the whole list. For a
    ''' grouped option, Up is allowed only past the first member of its group, so a move never
    ''' leaves the group. Example: [A(g), B(g), C] gives B index 1 &gt; 0, true, and A index 0,
    ''' false.
    ''' </summary>
    Public ReadOnly Property AutoFillOptionReorderUpButtonEnabled As Boolean
        Get
            If _selectedAutoFillOption IsNot Nothing Then
                Dim options = _optionSet.AutoFillOptions
                If _selectedAutoFillOption.Group = String.Empty Then
                    Return options.IndexOf(_selectedAutoFillOption) > 0
                Else
                    Dim firstOptionInGroupIndex = options.FindIndex(Function(o) o.Group = _selectedAutoFillOption.Group)
                    Return options.IndexOf(_selectedAutoFillOption) > firstOptionInGroupIndex
                End If
            ElseIf _selectedOccurrence Is Nothing AndAlso AFOutlineTreeView.SelectedItem IsNot Nothing Then
                Dim selectedGroupNode = AFOutlineTreeView.SelectedItem
                Return AFOutlineTreeView.Items.IndexOf(selectedGroupNode) > 0
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Mirrors the Up rule: an ungrouped option must not be last in the list, and a grouped one
    ''' must sit before the last member of its group. For a group header, the header must not be the
    ''' last top-level item.
    ''' </summary>
    Public ReadOnly Property AutoFillOptionReorderDownButtonEnabled As Boolean
        Get
            If _selectedAutoFillOption IsNot Nothing Then
                Dim options = _optionSet.AutoFillOptions
                If _selectedAutoFillOption.Group = String.Empty Then
                    Dim numOptions = _optionSet.AutoFillOptions.Count
                    Return options.IndexOf(_selectedAutoFillOption) < numOptions - 1
                Else
                    Dim lastOptionInGroupIndex = options.FindLastIndex(Function(o) o.Group = _selectedAutoFillOption.Group)
                    Return options.IndexOf(_selectedAutoFillOption) < lastOptionInGroupIndex
                End If
            ElseIf _selectedOccurrence Is Nothing AndAlso AFOutlineTreeView.SelectedItem IsNot Nothing Then
                Dim selectedGroupNode = AFOutlineTreeView.SelectedItem
                Dim numberOfGroups = AFOutlineTreeView.Items.Count
                Return AFOutlineTreeView.Items.IndexOf(selectedGroupNode) < numberOfGroups - 1
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property AutoFillOptionDeleteButtonEnabled As Boolean
        Get
            ' Deletion applies to any node kind, so a selection is the only requirement.
            Return AFOutlineTreeView.SelectedItem IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property AutoFillOptionRenameButtonEnabled As Boolean
        Get
            ' Occurrence nodes cannot be renamed; only option and group header nodes can.
            Return AFOutlineTreeView.SelectedItem IsNot Nothing AndAlso _selectedOccurrence Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Reads the live Word selection each time the getter runs. Bindings re-read it only when this
    ''' name is raised, which AutoFillOptionNewId does.
    ''' </summary>
    Public ReadOnly Property AddOptionButtonEnabled As Boolean
        Get
            Dim selection = Engine.Word.Application.Selection
            Return selection IsNot Nothing AndAlso selection.Range IsNot Nothing AndAlso AutoFillOptionNewId <> String.Empty
        End Get
    End Property

    ''' <summary>
    ''' The choice id entry is shown only for single-choice options that allow choices.
    ''' </summary>
    Public ReadOnly Property AutoFillChoiceNewIdVisible As Boolean
        Get
            Return _selectedAutoFillOption IsNot Nothing AndAlso _selectedAutoFillOption.AllowChoice AndAlso _selectedAutoFillOption.Type = AutoFillOptionType.SingleChoice
        End Get
    End Property

    Public ReadOnly Property AddChoiceButtonEnabled As Boolean
        Get
            ' An option that allows choices can take one when it has none yet. A single-choice
            ' option can take any number. So Bool and Text options are capped at one choice.
            If _selectedAutoFillOption IsNot Nothing AndAlso _selectedAutoFillOption.AllowChoice AndAlso (_selectedAutoFillOption.Choices.Count < 1 OrElse _selectedAutoFillOption.Type = AutoFillOptionType.SingleChoice) Then
                ' Bool choices need no id. Example: a Bool option with zero choices and an empty
                ' id returns True; once it holds one choice, the outer test fails and the result
                ' is False.
                Return _AutoFillChoiceNewId <> String.Empty OrElse _selectedAutoFillOption.Type = AutoFillOptionType.Bool
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property ResetChoiceButtonEnabled As Boolean
        Get
            ' Reset is offered only when the option actually holds at least one choice.
            Return _selectedAutoFillOption IsNot Nothing AndAlso _selectedAutoFillOption.AllowChoice AndAlso _selectedAutoFillOption.Choices IsNot Nothing AndAlso _selectedAutoFillOption.Choices.Any()
        End Get
    End Property

    Public ReadOnly Property ResetAllButtonEnabled As Boolean
        Get
            ' A constant False, so any control bound to it stays disabled.
            Return False
        End Get
    End Property

    Public ReadOnly Property AddOccurrenceButtonEnabled As Boolean
        Get
            Dim selection = Engine.Word.Application.Selection
            ' Besides a selected option and a Word selection, AFOptionIdTextBox must be empty. The
            ' TextChanged handler at the end re-raises this name when that box changes.
            Return selection IsNot Nothing AndAlso selection.Range IsNot Nothing AndAlso _selectedAutoFillOption IsNot Nothing AndAlso String.IsNullOrEmpty(AFOptionIdTextBox.Text)
        End Get
    End Property

    Public ReadOnly Property ChoiceEditorGroupEnabled As Boolean
        Get
            Return _selectedAutoFillOption IsNot Nothing AndAlso _selectedAutoFillOption.AllowChoice
        End Get
    End Property

    ''' <summary>
    ''' Headers of the expanded group nodes, recorded just before each rebuild so that expansion
    ''' survives RefreshTreeView.
    ''' </summary>
    Private expandedGroupNodeNames As List(Of String)

    Private Sub RecordExpandedGroupNodes()
        expandedGroupNodeNames = New List(Of String)
        ' Only top-level items are checked, and each one is cast to TreeViewItem. This holds
        ' because RefreshTreeView adds nothing else.
        For Each item As TreeViewItem In AFOutlineTreeView.Items
            If item.IsExpanded Then
                expandedGroupNodeNames.Add(CStr(item.Header))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears and rebuilds the whole tree from the option list. Ungrouped options become top-level
    ''' nodes. Grouped options go under a gray header, created when the first member is met, so each
    ''' header sits where its group's first option is. Example: [A, B(g1), C, D(g1)] yields A, g1{B,
    ''' D}, C.
    ''' </summary>
    Private Sub RefreshTreeView()
        RecordExpandedGroupNodes()
        AFOutlineTreeView.Items.Clear()
        Dim AFOptions = _optionSet.AutoFillOptions
        For Each AFOption As AutoFillOption In AFOptions
            Dim AFOptionItem = CreateTreeViewItemForOption(AFOption)
            If AFOption.Group <> String.Empty Then
                Dim groupItem = TryGetGroupItem(AFOption.Group)
                If groupItem Is Nothing Then
                    groupItem = New TreeViewItem With {
                        .Header = AFOption.Group,
                        .Background = Windows.Media.Brushes.LightGray
                    }
                    AFOutlineTreeView.Items.Add(groupItem)
                End If
                ' The expanded headers must be recorded before Items.Clear above, or this lookup
                ' would find nothing.
                If expandedGroupNodeNames.Contains(CStr(groupItem.Header)) Then
                    groupItem.IsExpanded = True
                End If
                groupItem.Items.Add(AFOptionItem)
            Else
                AFOutlineTreeView.Items.Add(AFOptionItem)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Searches top-level headers first, then their direct children: options inside a group, or
    ''' occurrence nodes under an ungrouped option. The first match wins. Setting IsSelected fires
    ''' SelectedItemChanged, which updates the selection fields. If no header matches, the selection
    ''' is left as it is.
    ''' </summary>
    Private Sub TrySelectTreeItem(headerName As String)
        For Each groupTreeViewItem As TreeViewItem In AFOutlineTreeView.Items
            If CStr(groupTreeViewItem.Header) = headerName Then
                groupTreeViewItem.IsSelected = True
                groupTreeViewItem.IsExpanded = True
                AFOutlineTreeView.Focus()
                Return
            End If
            For Each treeViewItemForOption As TreeViewItem In groupTreeViewItem.Items
                If CStr(treeViewItemForOption.Header) = headerName Then
                    treeViewItemForOption.IsSelected = True
                    treeViewItemForOption.IsExpanded = True
                    groupTreeViewItem.IsExpanded = True
                    AFOutlineTreeView.Focus()
                    Return
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' The Tag tells node kinds apart: option nodes carry the AutoFillOption, and occurrence nodes
    ''' carry an (option Id, occurrence Id) tuple. Occurrence headers are "... " followed by the
    ''' outline text from the option set.
    ''' </summary>
    Private Function CreateTreeViewItemForOption(AutoFillOption As AutoFillOption) As TreeViewItem
        Dim result = New TreeViewItem With {
            .Header = AutoFillOption.Name,
            .Tag = AutoFillOption
        }
        For Each occurrenceId In AutoFillOption.OccurrenceIds
            Dim occurrenceItem = New TreeViewItem With {
                .Header = "... " & _optionSet.GetOptionDocumentOutline(occurrenceId),
                .Tag = New Tuple(Of String, String)(AutoFillOption.Id, occurrenceId)
            }
            result.Items.Add(occurrenceItem)
        Next
        Return result
    End Function

    ''' <summary>
    ''' A SelectedItem of Nothing, such as during a rebuild, leaves the selection state unchanged.
    ''' _selectedOccurrence is set before SelectedAutoFillOption because that setter and the enable
    ''' getters read it.
    ''' </summary>
    Private Sub AFOutlineTreeView_SelectedItemChanged(sender As System.Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of System.Object))
        If AFOutlineTreeView.SelectedItem IsNot Nothing Then
            Dim selectedTag = CType(AFOutlineTreeView.SelectedItem, TreeViewItem).Tag
            ' An exact type comparison. A group header's Tag is Nothing, so it takes the Else
            ' branch and SelectedAutoFillOption becomes Nothing.
            If selectedTag IsNot Nothing AndAlso selectedTag.GetType = GetType(Tuple(Of String, String)) Then
                _selectedOccurrence = CType(selectedTag, Tuple(Of String, String))
                SelectedAutoFillOption = Nothing
            Else
                _selectedOccurrence = Nothing
                SelectedAutoFillOption = CType(selectedTag, AutoFillOption)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks only at top-level headers and returns Nothing when none matches; RefreshTreeView then
    ''' creates the group node.
    ''' </summary>
    Private Function TryGetGroupItem(group As String) As TreeViewItem
        Dim result As TreeViewItem = Nothing
        For Each AFOptionGroupNode As TreeViewItem In AFOutlineTreeView.Items
            If CStr(AFOptionGroupNode.Header) = group Then
                result = AFOptionGroupNode
                Exit For
            End If
        Next
        Return result
    End Function

    Private Sub AFOptionReorderUp_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            ' The header is captured before the rebuild so the same node can be reselected
            ' afterward.
            Dim themeLayoutName As Object = DirectCast(AFOutlineTreeView.SelectedItem, TreeViewItem).Header
            If _selectedAutoFillOption IsNot Nothing Then
                MoveOption(_selectedAutoFillOption, -1, 0)
            Else
                ' Moves a whole group up by shifting each member one step, starting with the
                ' first. Example: [X, A(g), B(g)]: A goes to index 0, giving [A, X, B], then B
                ' passes X, giving [A, B, X].
                Dim groupNode = CType(AFOutlineTreeView.SelectedItem, TreeViewItem)
                For Each childNode As TreeViewItem In groupNode.Items
                    MoveOption(CType(childNode.Tag, AutoFillOption), -1, 0)
                Next
            End If
            RefreshTreeView()
            TrySelectTreeItem(CStr(themeLayoutName))
            NotifyPropertyChanged("AutoFillOriginalOptions")
        Catch ex As Exception
            UserDialog.ShowMsgBox(Messages.Instance.Common.TitleError, MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
            Logging.Log.Fatal("Cannot reorder up option: {0}", ex)
        End Try
    End Sub

    Private Sub AFOptionReorderDown_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            ' The header is captured before the rebuild so the same node can be reselected
            ' afterward.
            Dim themeLayoutName As Object = DirectCast(AFOutlineTreeView.SelectedItem, TreeViewItem).Header
            If _selectedAutoFillOption IsNot Nothing Then
                MoveOption(_selectedAutoFillOption, 1, 0)
            Else
                Dim groupNode = CType(AFOutlineTreeView.SelectedItem, TreeViewItem)
                For Each childNode As TreeViewItem In groupNode.Items
                    ' Moving down starts with the first member, whose group siblings still sit
                    ' below it, so skip is Count-1. Example: [A(g), B(g), X] with skip 1: A lands
                    ' at 2, giving [B, X, A]; then B lands at 2, giving [X, A, B].
                    MoveOption(CType(childNode.Tag, AutoFillOption), 1, groupNode.Items.Count - 1)
                Next
            End If
            RefreshTreeView()
            TrySelectTreeItem(CStr(themeLayoutName))
            NotifyPropertyChanged("AutoFillOriginalOptions")
        Catch ex As Exception
            UserDialog.ShowMsgBox(Messages.Instance.Common.TitleError, MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
            Logging.Log.Fatal("Cannot add option: {0}", ex)
        End Try
    End Sub

    Private Sub AFDeleteButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            ' Document selection is cleared before anything is removed from the option set.
            _optionSet.DeselectOptions()
            If _selectedAutoFillOption IsNot Nothing Then
                _optionSet.RemoveOption(_selectedAutoFillOption.Id)
            ElseIf _selectedOccurrence IsNot Nothing Then
                _optionSet.RemoveOccurrence(_selectedOccurrence.Item1, _selectedOccurrence.Item2)
            Else
                ' A group header is selected. A group with no options only loses its name from
                ' AutoFillGroups. Otherwise, each option in it is removed after a Yes
                ' confirmation.
                Dim selectedGroupName As Object = DirectCast(AFOutlineTreeView.SelectedItem, TreeViewItem).Header
                Dim idsOfOptionsToDelete = _optionSet.TryGetOptionIdsOfGroup(CStr(selectedGroupName))
                If idsOfOptionsToDelete.Count() = 0 Then
                    AutoFillGroups.Remove(CStr(selectedGroupName))
                Else
                    Dim result = UserDialog.ShowMessageBox(String.Format(Messages.Instance.Word.Template.AutoDoc.ConfirmDeleteGroup, selectedGroupName), Messages.Instance.Word.Template.AutoDoc.DeleteGroup, System.Windows.Forms.MessageBoxButtons.YesNo)
                    If result = System.Windows.Forms.DialogResult.Yes Then
                        For Each optionId In idsOfOptionsToDelete
                            _optionSet.RemoveOption(optionId)
                        Next
                    End If
                End If
            End If
            NotifyPropertyChanged("AutoFillOptions")
            NotifyPropertyChanged("AutoFillOriginalOptions")
            RefreshTreeView()
            ' _selectedOccurrence is cleared before the setter runs, so the setter does not try to
            ' select an occurrence in the document that was just removed.
            _selectedOccurrence = Nothing
            SelectedAutoFillOption = Nothing
        Catch ex As Exception
            UserDialog.ShowMsgBox(Messages.Instance.Common.TitleError, MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
            Logging.Log.Fatal("Cannot delete: {0}", ex)
        End Try
    End Sub

    Private Sub AFOptionRename_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            ' The rename button is enabled only for option or group nodes, so no selected option
            ' means a group header.
            Dim renamingGroup = (_selectedAutoFillOption Is Nothing)
            Dim oldName As String = CStr(DirectCast(AFOutlineTreeView.SelectedItem, TreeViewItem).Header)
            Dim newNameForm = New Tools.UI.NameInputForm(If(renamingGroup, Messages.Instance.Word.Template.AutoDoc.RenameGroup, Messages.Instance.Word.Template.AutoDoc.RenameOption), oldName)
            newNameForm.ShowDialogForLorviLin()
            Dim newName = newNameForm.TextValue
            ' Nothing changes unless the dialog returns OK with a different name.
            If newNameForm.DialogResult = System.Windows.Forms.DialogResult.OK AndAlso oldName <> newName Then
                If renamingGroup Then
                    ' A group exists only as the Group text on its options, so renaming a group
                    ' rewrites that text on each matching option. The new name is then appended to
                    ' AutoFillGroups.
                    _optionSet.AutoFillOptions.ForEach(Sub(o)
                                                           If o.Group = oldName Then
                                                               o.Group = newName
                                                           End If
                                                       End Sub)
                    AutoFillGroups.Remove(oldName)
                    AutoFillGroups.Add(newName)
                    NotifyPropertyChanged("AutoFillGroups")
                Else
                    _optionSet.RenameOption(_selectedAutoFillOption.Id, newName)
                End If
                RefreshTreeView()
                TrySelectTreeItem(newName)
                NotifyPropertyChanged("AutoFillOriginalOptions")
            End If
        Catch ex As Exception
            UserDialog.ShowMsgBox(Messages.Instance.Common.TitleError, MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
            Logging.Log.Fatal("Cannot rename option: {0}", ex)
        End Try
    End Sub

    Private Sub AFAddOptionButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            ' The new option uses the typed id, the current Word selection range, the chosen type,
            ' the group combo text (which may be a new group) and the comment text.
            Dim comment = RichTextBoxHelper.GetText(AFOptionCommentRTB)
            Dim newOption = _optionSet.AddOption(_AutoFillOptionNewId, Engine.Word.Application.Selection.Range, _AutoFillOptionNewType, AFOptionGroupComboBox.Text, comment)
            ' A Nothing result is reported, but the panel is still cleared and the tree rebuilt.
            If newOption Is Nothing Then
                UserDialog.ShowMsgBox(Messages.Instance.Word.Template.AutoDoc.CannotAddOption, MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
            End If
            ClearOptionCreationPanel()
            ' Recomputed so that a group typed for the new option appears in the combo.
            SetupGroupComboBox()
            RefreshTreeView()
            NotifyPropertyChanged("AutoFillOriginalOptions")
            NotifyPropertyChanged("AddOccurrenceButtonEnabled")
        Catch ex As Exception
            UserDialog.ShowMsgBox(Messages.Instance.Common.TitleError, MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
            Logging.Log.Fatal("Cannot add option: {0}", ex)
        End Try
    End Sub

    Private Sub AFAddOccurrenceButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            Dim occurrenceId = _optionSet.AddOccurrence(_selectedAutoFillOption.Id, Engine.Word.Application.Selection.Range)
            ' On failure, the handler returns before clearing or rebuilding, so the panel keeps
            ' its state.
            If occurrenceId Is Nothing Then
                UserDialog.ShowMsgBox(Messages.Instance.Word.Template.AutoDoc.CannotAddOccurence, MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
                Return
            End If
            _optionSet.SelectOccurrence(occurrenceId)
            NotifyPropertyChanged("AddOccurrenceButtonEnabled")
            ClearOptionCreationPanel()
            RefreshTreeView()
        Catch ex As Exception
            UserDialog.ShowMsgBox(Messages.Instance.Common.TitleError, MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
            Logging.Log.Fatal("Cannot add occurrence: {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Normalizes the direction to ±1 and adds _skip extra steps. If the neighbor at the target
    ''' belongs to a different, non-empty group, it jumps that whole group. The insert index applies
    ''' to the list after removal. Example: [A, G1(g), G2(g), B] moving A down: distance 1+1=2,
    ''' remove gives [G1, G2, B], insert at 2 gives [G1, G2, A, B]. An index outside the list
    ''' throws, and the caller's Catch reports it.
    ''' </summary>
    Private Sub MoveOption(_option As AutoFillOption, _rawDirection As Integer, _skip As Integer)
        Dim direction = If(_rawDirection > 0, 1, -1)
        Dim distance = direction
        Dim options = _optionSet.AutoFillOptions
        Dim idx = options.IndexOf(_option)
        distance += _skip * direction
        Dim currentGroup = options(idx).Group
        Dim targetGroup = options(idx + distance).Group
        If targetGroup <> String.Empty AndAlso targetGroup <> currentGroup Then
            distance += CInt((options.LongCount(Function(o) o.Group = targetGroup) - 1) * direction)
        End If

        options.RemoveAt(idx)
        options.Insert(idx + distance, _option)
    End Sub

    ''' <summary>
    ''' Goes through the property setters so their notifications fire; the empty type string maps to
    ''' Text.
    ''' </summary>
    Private Sub ClearOptionCreationPanel()
        AutoFillOptionNewId = ""
        AutoFillOptionNewType = ""
        AutoFillChoiceNewId = ""
        AFOptionGroupComboBox.Text = ""
        AFOptionCommentRTB.Document.Blocks.Clear()
    End Sub

    ''' <summary>
    ''' Distinct non-empty group names, in order of first appearance in the option list. The
    ''' collection is replaced, not updated in place.
    ''' </summary>
    Private Sub SetupGroupComboBox()
        Dim AFGroups = (From o As AutoFillOption In _optionSet.AutoFillOptions
                        Where o.Group <> String.Empty
                        Select o.Group).Distinct()
        AutoFillGroups = New ObjectModel.ObservableCollection(Of String)(AFGroups)
        NotifyPropertyChanged("AutoFillGroups")
    End Sub

    Private Sub AFAddChoiceButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            ' Creates the choice from the current Word selection, in the option set's associated
            ' document, for the selected option.
            _optionSet.CreateOptionChoiceRange(_AutoFillChoiceNewId, _optionSet.AssociatedDocument, _selectedAutoFillOption, Engine.Word.Application.Selection.Range)
            ' Assigning the same option again reruns the setter, which clears the panel and
            ' refreshes the enable states. For example, AddChoiceButtonEnabled turns False once a
            ' Bool option holds its one choice.
            SelectedAutoFillOption = _selectedAutoFillOption
            ' Word's Selection.Move with default arguments collapses the selection and moves one
            ' character.
            Engine.Word.Application.Selection.Move()
            NotifyPropertyChanged("ResetChoiceButtonEnabled")
        Catch ex As Exception
            UserDialog.ShowMsgBox(Messages.Instance.Common.TitleError, MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
            Logging.Log.Fatal("Cannot add choice", ex)
        End Try
    End Sub

    Private Sub AFResetChoiceButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            ' Each choice's bookmark is removed from the document before the choices are cleared,
            ' while their ids are still available.
            Dim bookmarks As New BookmarkManager(_optionSet.AssociatedDocument)
            For Each item In _selectedAutoFillOption.Choices
                bookmarks.RemoveBookmark(BookmarkManager.GetBookmarkIdFrom(item.Id), True)
            Next
            _selectedAutoFillOption.RemoveChoices()
            AutoFillChoiceNewId = ""
            ' Reselects the option in the document after its choices are gone.
            _optionSet.DeselectOptions()
            _optionSet.SelectOption(_selectedAutoFillOption.Id)
            NotifyPropertyChanged("ResetChoiceButtonEnabled")
        Catch ex As Exception
            UserDialog.ShowMsgBox(Messages.Instance.Common.TitleError, MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
            Logging.Log.Fatal("Cannot reset choice", ex)
        End Try
    End Sub

    Private Sub AFSaveOptionsButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            ' Document selection and the panel selection are cleared before UpdateTemplatePath is
            ' called with the current template path.
            _optionSet.DeselectOptions()
            SelectedAutoFillOption = Nothing
            NotifyPropertyChanged("SelectedAutoFillOption")
            _optionSet.UpdateTemplatePath(_optionSet.TemplatePath)
        Catch ex As Exception
            UserDialog.ShowMsgBox(Messages.Instance.Common.TitleError, MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
            Logging.Log.Fatal("Cannot save AutoDoc template", ex)
        End Try
    End Sub

    Private Sub ScrollViewer_PreviewMouseWheel(sender As Object, e As System.Windows.Input.MouseWheelEventArgs)
        Dim scrollViewer = CType(sender, ScrollViewer)
        ' Subtracting Delta scrolls with the wheel: offset 300 with a Delta of 120 becomes 180.
        ' Handled stops inner controls from taking the event.
        scrollViewer.ScrollToVerticalOffset(scrollViewer.VerticalOffset - e.Delta)
        e.Handled = True
    End Sub

    Private Sub Grid_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Dim doc = Engine.Word.Application.ActiveDocument
        ' A read-only document gets a warning and the pane is hidden, but CleanTemplate still
        ' runs.
        If doc.ReadOnly Then
            UserDialog.ShowMessageBox(Messages.Instance.Word.Template.AutoDoc.ReadOnly, Messages.Instance.Common.TitleActionImpossible, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            _customTaskPane.Visible = False
        End If
        CleanTemplate()
    End Sub

    Private Sub CleanTemplate()
        ' Resets SelectedBoolean to Nothing on each option in the set.
        _optionSet.AutoFillOptions.ForEach(Sub(o) o.SelectedBoolean = Nothing)
    End Sub

    Private Sub AFOptionIdTextBox_TextChanged(sender As Object, e As TextChangedEventArgs) Handles AFOptionIdTextBox.TextChanged
        ' AddOccurrenceButtonEnabled reads this box's text, so it must be re-raised on each
        ' change.
        NotifyPropertyChanged("AddOccurrenceButtonEnabled")
    End Sub
End Class
End Namespace
