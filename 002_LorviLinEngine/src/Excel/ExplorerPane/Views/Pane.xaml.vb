' Code-behind for the Explorer pane's WPF view. It binds to the pane view model and moves keyboard
' focus into the pane, either when asked or when the view model raises
' SheetFromAnotherWorkbookSelected.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Excel.ExplorerPane.ViewModels
Imports LorviLin.Engine.ExcelToolbox.Helpers

Namespace Excel.ExplorerPane.Views
    Partial Public Class Pane
        Inherits System.Windows.Controls.UserControl

        Public Sub New()
            InitializeComponent()
        End Sub

        Friend Sub New(paneViewModel As PaneViewModel)
            Me.New()
            DataContext = paneViewModel
            AddHandler paneViewModel.SheetFromAnotherWorkbookSelected, AddressOf ForceFocus
        End Sub

        Public Sub ForceFocus()
            ' Focus goes to the Excel spreadsheet first, then to the tree view, and to the search
            ' bar only if focusing the tree view threw.
            ExcelHelper.SetFocusToExcelSpreadsheet()
            Dim treeViewFocused = TryFocusTreeView()

            If Not treeViewFocused Then
                TryFocusSearchBar()
            End If
        End Sub

        Private Function TryFocusTreeView() As Boolean
            Try
                TreeView.Focus()
                ' True is returned whenever Focus does not throw, whatever Boolean Focus itself
                ' returns.
                Return True
            Catch ex As Exception
                Log.Error("Can't select Explorer Pane TreeView")
                Return False
            End Try
        End Function

        Private Sub TryFocusSearchBar()
            Try
                SearchBar.Focus()
            Catch ex As Exception
                Log.Error("Can't select Explorer Pane SearchBar")
            End Try
        End Sub
    End Class
End Namespace
