' Represents one worksheet as a tree item in the explorer pane, exposes its name and hidden state,
' and activates the real sheet when the item becomes selected. Selecting marks and expands the
' parent workbook item, then queues activation on the main thread's dispatcher at idle priority.
' Activation is guarded by a flag shared across all instances. The view re-reads Name or
' IsHiddenSheet only when RefreshName or RefreshVisibility is called.
Imports System.Windows.Input
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.OfficeWrapper.Sheet
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports Microsoft.Office.Interop.Excel

Namespace Excel.ExplorerPane.ViewModels
    Public Class SheetViewModel
        Inherits NotifyPropertyChangedBase
        Implements ISheetViewModel

        Private ReadOnly _sheet As ISheet
        Private ReadOnly _parent As IWorkbookViewModel
        Private _isSelected As Boolean
        ''' <summary>
        ''' Shared across every SheetViewModel: while one activation is queued or running, requests
        ''' from any other sheet return without queuing anything.
        ''' </summary>
        Private Shared _alreadyActivating As Boolean
        Private _isVisible As Boolean

        Public Sub New(sheet As ISheet, parent As IWorkbookViewModel)
            _sheet = sheet
            _parent = parent
            IsVisible = True
            ' Clicking only raises Clicked, which the pane uses for usage tracking; the sheet is
            ' activated through IsSelected instead.
            _LeftClickOnWorkSheet = New ActionCommand(Sub() RaiseEvent Clicked(), True, "Explorer Pane left click on worksheet")
        End Sub

        Public ReadOnly Property LeftClickOnWorkSheet As ICommand

        Public Event Clicked As ISheetViewModel.ClickedEventHandler Implements ISheetViewModel.Clicked
        Public Event SheetFromAnotherWorkbookSelected As ISheetViewModel.SheetFromAnotherWorkbookSelectedEventHandler Implements ISheetViewModel.SheetFromAnotherWorkbookSelected

        Public Property IsExpanded As Boolean Implements ITreeViewItemViewModel.IsExpanded

        Public ReadOnly Property Name As String Implements ISheetViewModel.Name
            Get
                Return _sheet.Name
            End Get
        End Property

        Public Property IsSelected As Boolean Implements ITreeViewItemViewModel.IsSelected
            Get
                Return _isSelected
            End Get
            Set(value As Boolean)
                ' Setting the same value returns early, so neither the notification nor the
                ' activation repeats. Deselecting only updates the field and notifies; the
                ' parent's flags are not touched.
                If _isSelected = value Then
                    Return
                End If
                _isSelected = value
                NotifyPropertyChanged("IsSelected")
                If _isSelected Then
                    _parent.IsParentOfSelectedSheet = True
                    _parent.IsExpanded = True
                    StartActivateSheet()
                End If
            End Set
        End Property

        Private Sub StartActivateSheet()
            If _alreadyActivating Then
                Return
            End If
            _alreadyActivating = True
            ' Runs at ApplicationIdle so the Excel calls happen after pending UI work; the
            ' returned operation is handed to FireAndForget rather than awaited.
            Engine.Instance.MainThreadDispatcher.InvokeAsync(Sub()
                                                                 Try
                                                                     ' Compared before TryActivate so the check reflects
                                                                     ' the workbook that was active when the selection
                                                                     ' happened.
                                                                     Dim isDifferentWorkbook As Boolean = Engine.Excel.Application.ActiveWorkbook IsNot _sheet.ParentWorkbook
                                                                     _sheet.TryActivate()
                                                                     If isDifferentWorkbook Then
                                                                         RaiseEvent SheetFromAnotherWorkbookSelected()
                                                                     End If

                                                                 Finally
                                                                     ' Reset in Finally so that an exception from the
                                                                     ' workbook lookup or TryActivate does not leave the
                                                                     ' shared flag set and block every later activation.
                                                                     _alreadyActivating = False
                                                                 End Try
                                                             End Sub, System.Windows.Threading.DispatcherPriority.ApplicationIdle).FireAndForget(Nothing)
        End Sub

        Public Property IsVisible As Boolean Implements ITreeViewItemViewModel.IsVisible
            Get
                Return _isVisible
            End Get
            Set(value As Boolean)
                If _isVisible = value Then
                    Return
                End If
                _isVisible = value
                NotifyPropertyChanged("IsVisible")
            End Set
        End Property

        Public ReadOnly Property IsHiddenSheet As Boolean
            Get
                ' True for both hidden and very hidden sheets; only xlSheetVisible gives False.
                Return _sheet.Visible <> XlSheetVisibility.xlSheetVisible
            End Get
        End Property

        Public Sub RefreshName() Implements ISheetViewModel.RefreshName
            NotifyPropertyChanged("Name")
        End Sub

        Public Sub RefreshVisibility() Implements ISheetViewModel.RefreshVisibility
            NotifyPropertyChanged("IsHiddenSheet")
        End Sub

        Public Function IsDeleted() As Boolean Implements ISheetViewModel.IsDeleted
            Return _sheet.IsDeleted
        End Function
    End Class
End Namespace
