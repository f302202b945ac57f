Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Excel.ExplorerPane.Models
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace Excel.ExplorerPane.ViewModels
    ''' <summary>
    ''' A workbook in the explorer pane with its sheets. Only one workbook at a time is the parent
    ''' of the selected sheet.
    ''' </summary>
    Public Class WorkbookViewModel
        Inherits NotifyPropertyChangedBase
        Implements IWorkbookViewModel

        Private ReadOnly _workbook As IExplorerPaneWorkbook
        Private ReadOnly _siblings As ObservableCollection(Of IWorkbookViewModel)
        Private _isExpanded As Boolean
        Private _isSelected As Boolean
        Private _isVisible As Boolean = True
        Private _isParentOfSelectedSheet As Boolean

        Public Event Clicked As IWorkbookViewModel.ClickedEventHandler Implements IWorkbookViewModel.Clicked

        Public Sub New(workbook As IExplorerPaneWorkbook, siblings As ObservableCollection(Of IWorkbookViewModel), sheetViewModels As ObservableCollection(Of ISheetViewModel))
            _workbook = workbook
            _siblings = siblings
            Me.SheetViewModels = sheetViewModels
            LeftClickOnWorkbook = New ActionCommand(Sub() RaiseEvent Clicked(), True, "Explorer Pane left click on workbook")
        End Sub

        Public ReadOnly Property LeftClickOnWorkbook As ICommand
        Public ReadOnly Property SheetViewModels As ObservableCollection(Of ISheetViewModel) Implements IWorkbookViewModel.SheetViewModels

        Public ReadOnly Property Name As String Implements IWorkbookViewModel.Name
            Get
                Return _workbook.Name
            End Get
        End Property

        Public Property IsParentOfSelectedSheet As Boolean Implements IWorkbookViewModel.IsParentOfSelectedSheet
            Get
                Return _isParentOfSelectedSheet
            End Get
            Set(value As Boolean)
                If _isParentOfSelectedSheet = value Then Return
                _isParentOfSelectedSheet = value
                If value Then
                    For Each other In _siblings.Where(Function(sibling) sibling IsNot Me)
                        other.IsParentOfSelectedSheet = False
                    Next
                Else
                    For Each sheet In SheetViewModels
                        sheet.IsSelected = False
                    Next
                End If
                NotifyPropertyChanged("IsParentOfSelectedSheet")
            End Set
        End Property

        Public Property IsExpanded As Boolean Implements ITreeViewItemViewModel.IsExpanded
            Get
                Return _isExpanded
            End Get
            Set(value As Boolean)
                _isExpanded = value
                NotifyPropertyChanged("IsExpanded")
            End Set
        End Property

        Public Property IsSelected As Boolean Implements ITreeViewItemViewModel.IsSelected
            Get
                Return _isSelected
            End Get
            Set(value As Boolean)
                _isSelected = value
                NotifyPropertyChanged("IsSelected")
            End Set
        End Property

        Public Property IsVisible As Boolean Implements ITreeViewItemViewModel.IsVisible
            Get
                Return _isVisible
            End Get
            Set(value As Boolean)
                _isVisible = value
                NotifyPropertyChanged("IsVisible")
            End Set
        End Property

        Public Function IsMinimized() As Boolean Implements IWorkbookViewModel.IsMinimized
            Return _workbook.IsMinimized()
        End Function

        ''' <summary>A closed workbook no longer gives its name.</summary>
        Public Function IsInvalid() As Boolean Implements IWorkbookViewModel.IsInvalid
            Return _workbook.Name Is Nothing
        End Function

        Public Sub RefreshName() Implements IWorkbookViewModel.RefreshName
            NotifyPropertyChanged("Name")
        End Sub

        ''' <summary>Lists the sheets again as the workbook has them now.</summary>
        Public Sub Refresh() Implements IWorkbookViewModel.Refresh
            SheetViewModels.Clear()
            For Each sheet In _workbook.Sheets.Where(Function(s) s.Visible <> Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetVeryHidden)
                SheetViewModels.Add(New SheetViewModel(sheet, Me))
            Next
            RefreshName()
        End Sub
    End Class
End Namespace
