' Window and view models for managing saved table styles. The window binds to a view model that
' wraps each style from ITableStyleService in a TableStyleViewModel and exposes commands to insert
' a sample, replace, rename and delete. The view model never edits its list directly; changes go
' through the service, whose TableStylesUpdated event rebuilds the whole collection and marks the
' session modified. On closing, a modified session tells the change handler that PowerPoint table
' styles are out of date, asks it to dispatch, and then detaches from the service event. Each
' command records a stats action, though at differing points relative to its prompt.
Imports System.ServiceModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.UI.Validation
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Input
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Message


Namespace PowerPoint.ShapeManipulation.TableStyles
    Public Class TableStylesManagerWindowViewModel
        Inherits Common.Wpf.NotifyPropertyChangedBase

        Private ReadOnly _tableStyleService As ITableStyleService
        Private ReadOnly _templatesAndStylesChangeHandler As OfficeAddin.TemplatesAndStylesChange.ITemplatesAndStylesChangeHandler
        ''' <summary>
        ''' Set only in OnUpdated; if the service never raises TableStylesUpdated, closing does
        ''' nothing.
        ''' </summary>
        Private _isModified As Boolean
        Private _tableStyleViewModels As ObjectModel.ObservableCollection(Of TableStyleViewModel)
        Public ReadOnly Property TableStyleViewModels As ObjectModel.ObservableCollection(Of TableStyleViewModel)
            Get
                Return _tableStyleViewModels
            End Get
        End Property

        ''' <summary>
        ''' UpdateViewModels notifies only TableStyleViewModels, so bindings to this flag refresh
        ''' only when DeleteTableStyle raises its change explicitly.
        ''' </summary>
        Public ReadOnly Property HasTableStyles As Boolean
            Get
                Return TableStyleViewModels.Count <> 0
            End Get
        End Property

        Public Sub New(templatesAndStylesChangeHandler As OfficeAddin.TemplatesAndStylesChange.ITemplatesAndStylesChangeHandler, tableStyleService As ITableStyleService)
            _templatesAndStylesChangeHandler = templatesAndStylesChangeHandler
            _tableStyleService = tableStyleService
            ' The initial load calls UpdateViewModels directly rather than OnUpdated, so opening
            ' the window alone never counts as a modification.
            UpdateViewModels()
            AddHandlers()
        End Sub

        Private Sub AddHandlers()
            AddHandler _tableStyleService.TableStylesUpdated, AddressOf OnUpdated
        End Sub

        Private Sub RemoveHandlers()
            ' Detaching stops the service from calling OnUpdated on this view model after the
            ' window has closed.
            RemoveHandler _tableStyleService.TableStylesUpdated, AddressOf OnUpdated
        End Sub

        Private Sub OnUpdated()
            _isModified = True
            UpdateViewModels()
        End Sub

        Private Sub UpdateViewModels()
            ' Builds a new collection each time instead of changing the existing one, so views
            ' pick it up only through the notification below, and every IsSelected flag resets to
            ' False.
            _tableStyleViewModels = _tableStyleService.GetTableStyles().Select(Function(s) New TableStyleViewModel(s)).ToObservableCollection()
            NotifyPropertyChanged("TableStyleViewModels")
        End Sub

        ''' <summary>
        ''' Executed from the window's Closing handler rather than bound in markup.
        ''' </summary>
        Public Property OnWindowClosingCommand As ICommand = New Tools.LorviLinTheme.Commands.ActionCommand(AddressOf OnWindowClosing, True, "Template Manager OnWindowClosing")

        Private Sub OnWindowClosing()
            ' With no service update during this session, there is nothing to propagate.
            If Not _isModified Then
                Return
            End If

            ' The out-of-date signal is raised before DispatchEventIfNeeded so that the dispatch
            ' call sees it.
            _templatesAndStylesChangeHandler.SignalPowerPointTableStylesOutOfDate()
            _templatesAndStylesChangeHandler.DispatchEventIfNeeded()
            RemoveHandlers()
        End Sub

        ''' <summary>
        ''' The command parameter is cast to TableStyleViewModel, as it is for the other commands,
        ''' so bindings must pass the row's view model.
        ''' </summary>
        Public Property InsertSampleTableCommand As ICommand = New Tools.LorviLinTheme.Commands.ActionCommand(Sub(o As Object) InsertSampleTable(CType(o, TableStyleViewModel)), True, "Insert sample table in slide")

        Private Sub InsertSampleTable(tableStyle As TableStyleViewModel)
            Dim result = _tableStyleService.InsertSampleTable(tableStyle.Style)

            ' Returning early here means only successful inserts are tracked.
            If result = ITableStyleService.InsertSampleTableResult.FailedToInsertSampleTable Then
                Return
            End If

            TrackStatWithMetadata("InsertSampleTableCommand")
        End Sub

        Public Property ReplaceCommand As ICommand = New Tools.LorviLinTheme.Commands.ActionCommand(Sub(o As Object) ReplaceTableStyle(CType(o, TableStyleViewModel)), True, "Replace selected table style")

        Private Sub ReplaceTableStyle(oldViewModel As TableStyleViewModel)
            ' Tracked before the confirmation prompt, so cancelled replacements are counted too.
            TrackStatWithMetadata("ReplaceCommand")

            Dim userChoices = NinjectKernel.Get(Of IUserPromptService).Warn(New Tools.UI.UserPrompts.Warnings.UserWarningParameters(Messages.PowerPoint.ShapeManipulation.ShapeStyles.ReplaceWithSelectedTableConfirmTitle, Messages.Instance.Common.ReplaceConfirmMessage).WithCustomConfirmButtonText(Messages.Instance.Common.Replace))

            ' Any choice other than 0 is treated as a refusal; DeleteTableStyle instead compares
            ' against UserChoices.Cancellation.
            If userChoices <> 0 Then
                Return
            End If

            ' Any refresh of the list comes from the service's TableStylesUpdated event, not from
            ' this method.
            _tableStyleService.ReplaceTableStyleWithSelectedTable(oldViewModel.Name)
        End Sub

        Public Property RenameCommand As ICommand = New Tools.LorviLinTheme.Commands.ActionCommand(Sub(o As Object) OpenRenameDialog(CType(o, TableStyleViewModel)), True, "Rename selected table style")
        Private Sub OpenRenameDialog(tableStyleViewModel As TableStyleViewModel)
            Dim oldName = tableStyleViewModel.Name
            Dim ruleSet = GetRuleSet(tableStyleViewModel.Name)
            Dim dialog = InputBox.CreateFrom(Messages.PowerPoint.ShapeManipulation.ShapeStyles.RenameTableStyleTitle, Messages.PowerPoint.ShapeManipulation.ShapeStyles.EnterNewName, ruleSet, oldName, 0, Nothing)

            dialog.SaferShowDialogWithOwner(Nothing)

            Dim newName As String = dialog.Input

            ' Cancelling or keeping the current name skips both tracking and the rename.
            If dialog.Canceled OrElse newName = tableStyleViewModel.Name Then
                Return
            End If

            TrackStatWithMetadata("RenameCommand")
            _tableStyleService.Rename(tableStyleViewModel.Name, newName)
        End Sub
        ''' <summary>
        ''' Checks names case-insensitively against every other style plus a name validator from the
        ''' admin styles path. The style being renamed is excluded, so its own name stays valid. For
        ''' example, with styles Blue and Red, renaming Blue leaves the list as Red, so red is
        ''' rejected while Blue is accepted.
        ''' </summary>
        Private Function GetRuleSet(styleName As String) As ITextValidationRuleSet
            Dim whereConditions = Function(t As TableStyleViewModel) t.Name <> styleName
            Dim path = LorviLin.Common.Config.FileSystem.PowerPointAdminStyles(True)
            Dim nameValidator = path.GetNameValidator()
            Dim names = _tableStyleViewModels.Where(whereConditions).Select(Function(t) t.Name).ToList()
            Return TextValidationRuleSet.CreateItemNameValidationRuleSet(nameValidator, names, Messages.PowerPoint.ShapeManipulation.ShapeStyles.StyleNameAlreadyExists, ItemIsUnique.Options.IgnoreCase)
        End Function

        Public Property DeleteCommand As ICommand = New Tools.LorviLinTheme.Commands.ActionCommand(Sub(o As Object) DeleteTableStyle(CType(o, TableStyleViewModel)), True, "Delete selected table style")
        Private Sub DeleteTableStyle(tableStyleViewModel As TableStyleViewModel)
            ' Tracked before the prompt, as in ReplaceTableStyle, so cancelled deletions are
            ' counted.
            TrackStatWithMetadata("DeleteCommand")

            Dim warningMessage = String.Format(Messages.PowerPoint.ShapeManipulation.ShapeStyles.ConfirmDeletion, tableStyleViewModel.Name)
            Dim userChoice = NinjectKernel.Get(Of IUserPromptService).Warn(New Tools.UI.UserPrompts.Warnings.UserWarningParameters(Messages.PowerPoint.ShapeManipulation.ShapeStyles.ConfirmDeletionTitle, warningMessage).WithCustomConfirmButtonText(Messages.Instance.Common.Delete))
            ' Only an explicit cancellation aborts; any other choice goes on to delete.
            If userChoice = UserChoices.Cancellation Then
                Return
            End If

            _tableStyleService.Delete(tableStyleViewModel.Name)

            ' Raised here because the rebuild triggered by the service event notifies only
            ' TableStyleViewModels.
            NotifyPropertyChanged("HasTableStyles")
        End Sub

        ''' <summary>
        ''' Every action is logged under the single PPTOpenTableStylesManager action, with the
        ''' command name as its only metadata entry.
        ''' </summary>
        Private Shared Sub TrackStatWithMetadata(actionName As String)
            Dim thumbnailStatMetadata = New TableStylesManagerMetadata(actionName)

            Stats.Tracking.StatsTracker.TrackSingleAction(Stats.Tracking.LorviLinActions.PPTOpenTableStylesManager, thumbnailStatMetadata)
        End Sub
    End Class

    ''' <summary>
    ''' Read-only wrapper that exposes a style's fields for binding; IsSelected is its only state of
    ''' its own and starts as False.
    ''' </summary>
    Public Class TableStyleViewModel
        Public Property IsSelected As Boolean
        Public ReadOnly Property Style As Styles.TableStyle
        Public ReadOnly Property FullName As String
            Get
                Return Style.FullName
            End Get
        End Property

        Public ReadOnly Property Thumbnail As Byte()
            Get
                Return Style.Thumbnail
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return Style.Name
            End Get
        End Property

        Public ReadOnly Property IsTeamStyle As Boolean
            Get
                Return Style.IsTeamStyle
            End Get
        End Property

        Sub New(style As Styles.TableStyle)
            _Style = style
            IsSelected = False
        End Sub
    End Class

    Public Class TableStylesManagerMetadata
        Implements Stats.Tracking.IMetadata

        Public ReadOnly Property Metadata As String() Implements Stats.Tracking.IMetadata.Metadata

        Public Sub New(actionName As String)
            ' A one-element array that holds just the action name.
            Metadata = {actionName}
        End Sub
    End Class

    Partial Public Class TableStylesManagerWindow
        Inherits WpfWindow

        ''' <summary>
        ''' Holds the same instance as DataContext; Window_Closing reaches the view model through
        ''' this property, while bindings use DataContext.
        ''' </summary>
        Public Property ViewModel As TableStylesManagerWindowViewModel
        Public Sub New(tableStylesManagerWindowViewModel As TableStylesManagerWindowViewModel)
            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            ViewModel = tableStylesManagerWindowViewModel
            DataContext = tableStylesManagerWindowViewModel
        End Sub

        Private Sub Window_Closing(sender As Object, e As ComponentModel.CancelEventArgs)
            ' OnWindowClosing takes no argument, so the parameter is Nothing.
            ViewModel.OnWindowClosingCommand.Execute(Nothing)
        End Sub

        Private Sub InsertMenuItem_OnClick(sender As Object, e As RoutedEventArgs)
            ' Walks up from the menu item to its Menu, then a Border, then the Popup, and closes
            ' that popup after a click. This chain fails if the element nesting in markup changes.
            CType(CType(CType(CType(sender, MenuItem).Parent, Menu).Parent, Border).Parent, Popup).IsOpen = False
        End Sub
    End Class
End Namespace
