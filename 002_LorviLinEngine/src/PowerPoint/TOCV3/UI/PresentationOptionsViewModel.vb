' Holds the option tabs and the selected tab index that the pane view binds to. The index starts
' at 0 and is changed only by SelectTab, which finds a tab by its header.
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition

Namespace PowerPoint.TOCV3.UI
    Public Class PresentationOptionsViewModel
        Inherits NotifyPropertyChangedBase

        Public ReadOnly Property PresentationOptionsTabsViewModels As IEnumerable(Of IPresentationOptionsTabViewModel)

        Private _selectedIndex As Integer

        Public Property SelectedIndex As Integer
            Get
                Return _selectedIndex
            End Get
            Private Set
                _selectedIndex = Value
                NotifyPropertyChanged(NameOf(SelectedIndex))
            End Set
        End Property

        Public Sub New(presentationOptionsTabViewModels As IEnumerable(Of IPresentationOptionsTabViewModel))
            Me.PresentationOptionsTabsViewModels = presentationOptionsTabViewModels
            SelectedIndex = 0
        End Sub

        Sub SelectTab(tabName As String)
            Dim tabIndex = PresentationOptionsTabsViewModels.ToList.FindIndex(Function(tab) tab.Header = tabName)
            ' An unknown header keeps the current selection. When headers repeat, the first match
            ' wins.
            If tabIndex = -1 Then Return
            SelectedIndex = tabIndex
        End Sub

    End Class
End Namespace
