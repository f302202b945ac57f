' Wraps a wizard item as a checkable row. The first time the row is checked, it loads the item's
' image, label and initials through the data service. Checking and unchecking notify bindings and
' raise CheckedChanged. Loaded and the final notifications tell the view when the fetched data is
' ready, whether or not the fetch succeeded.
Imports System.Security
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.PowerPoint.TemplateWizard.UI.ViewModel.SelectedItemDataService
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports System.Windows.Input

Namespace PowerPoint.TemplateWizard.UI.ViewModel
    ''' <summary>
    ''' This class handles all the state and data we need for an item that can be checked into the Template Wizard UI.
    ''' </summary>
    Public Class MultiSelectionWizardListItem
        Inherits NotifyPropertyChangedBase
        Implements IMultiSelectionWizardListItem

        Private ReadOnly _selectedItemDataService As ISelectedItemDataService
        Public Event CheckedChanged()
        Public ReadOnly Property Item As IWizardListItem Implements IMultiSelectionWizardListItem.Item
        Public Property Loaded As Boolean Implements IMultiSelectionWizardListItem.Loaded
        Public Property Image As Byte() Implements IMultiSelectionWizardListItem.Image
        Public Property Label As String Implements IMultiSelectionWizardListItem.Label
        Public Property NameOrInitials As String Implements IMultiSelectionWizardListItem.NameOrInitials
        Private _isChecked As Boolean

        ''' <summary>
        ''' Notification and CheckedChanged fire only on a real change. A load starts whenever the
        ''' value becomes or stays True, and the Loaded check inside stops repeat fetches once one
        ''' has finished.
        ''' </summary>
        Public Property IsChecked As Boolean Implements IMultiSelectionWizardListItem.IsChecked
            Get
                Return _isChecked
            End Get
            Set(value As Boolean)
                If _isChecked <> value Then
                    _isChecked = value
                    NotifyPropertyChanged(NameOf(IsChecked))
                    RaiseEvent CheckedChanged()
                End If
                If _isChecked Then RetrieveSelectedItemDataAsync().FireAndForget()
            End Set
        End Property

        Private _isVisible As Boolean
        Public Property IsVisible As Boolean Implements IMultiSelectionWizardListItem.IsVisible
            Get
                Return _isVisible
            End Get
            Set(value As Boolean)
                If _isVisible <> value Then
                    _isVisible = value
                    NotifyPropertyChanged(NameOf(IsVisible))
                End If
            End Set
        End Property

        Public ReadOnly Property UncheckItem As ICommand Implements IMultiSelectionWizardListItem.UncheckItem
        ''' <summary>
        ''' Until fetched initials arrive, NameOrInitials shows the item's display name. The uncheck
        ''' command sets IsChecked to False, which raises CheckedChanged.
        ''' </summary>
        Public Sub New(item As IWizardListItem, selectedItemDataService As ISelectedItemDataService)
            _selectedItemDataService = selectedItemDataService
            Me.Item = item
            NameOrInitials = item.DisplayName
            _UncheckItem = New ActionCommand(Sub() IsChecked = False, True, "Template Wizard multiselection uncheck item")
            Loaded = False
        End Sub

        Private Async Function RetrieveSelectedItemDataAsync() As Task
            If Loaded Then Return
            Try
                ' All three requests start before the await so they run at the same time, and
                ' reading Result after WhenAll does not block.
                Dim imageTask = _selectedItemDataService.GetImageAsync(Item.KeyString, True)
                Dim labelTask = _selectedItemDataService.GetLabelAsync(Item.KeyString)
                Dim initialsTask = _selectedItemDataService.GetInitialsAsync(Item.KeyString)
                Await Task.WhenAll(labelTask, imageTask, initialsTask)
                Me.Image = imageTask.Result
                Me.Label = labelTask.Result
                Dim retrievedNameOrInitials As String = initialsTask.Result
                ' An empty or Nothing initials result keeps the display name set in the
                ' constructor.
                If Not String.IsNullOrEmpty(retrievedNameOrInitials) Then
                    Me.NameOrInitials = retrievedNameOrInitials
                End If
            Catch accessException As UnauthorizedAccessException
                Log.Error(accessException.Message)
            Catch ex As TemplateWizardException
                Log.Error(ex.Message)
            Catch ex As Exception
                Log.Error("Template Wizard: failed to retrieve image and title from CvPartner")
            Finally
                ' Loaded becomes True even after a failure, so a failed fetch is not retried.
                ' Image, Label and NameOrInitials are plain properties, so they are announced
                ' together here.
                Loaded = True
                NotifyPropertiesChanged(NameOf(Loaded), NameOf(Label), NameOf(Image), NameOf(NameOrInitials))
            End Try
        End Function

    End Class
End Namespace
