' Base view model for nodes of the Smart Check tree, exposing expand state, select state and child
' nodes to WPF bindings. A node is created either under a parent node or, as a root, with the
' controller, and only one of the two is stored. Property changes can be bubbled: each ancestor
' re-raises the same property name, and the root passes it to the controller's SettingsViewModel.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace WordToolbox.SmartCheck.UI
<Reflection.Obfuscation(Exclude:=True, Feature:="default")>
Public Class TreeViewItemViewModel
    Implements INotifyPropertyChanged
    Public ReadOnly Property Children As ObservableCollection(Of TreeViewItemViewModel)

    Private ReadOnly _parent As TreeViewItemViewModel
    Private _isExpanded As Boolean
    Private _isSelected As Boolean
    Private ReadOnly _controller As SmartCheckController

    Protected Sub New(parent As TreeViewItemViewModel)
        Me._parent = parent
        Me.Children = New System.Collections.ObjectModel.ObservableCollection(Of TreeViewItemViewModel)()
    End Sub
    Protected Sub New(ByRef controller As SmartCheckController)
        Me._controller = controller
        Me.Children = New System.Collections.ObjectModel.ObservableCollection(Of TreeViewItemViewModel)()
    End Sub
    Protected ReadOnly Property Parent As TreeViewItemViewModel
        Get
            Return Me._parent
        End Get
    End Property
    Public Property IsExpanded() As Boolean
        Get
            Return Me._isExpanded
        End Get
        Set(value As Boolean)
            If value <> Me._isExpanded Then
                Me._isExpanded = value
                OnPropertyChanged("IsExpanded")
            End If

            ' Runs even when the value did not change, so expanding a node always expands every
            ' ancestor up to the root; collapsing leaves ancestors untouched.
            If Me._isExpanded AndAlso Me._parent IsNot Nothing Then
                Me._parent.IsExpanded = True
            End If
        End Set
    End Property
    Public Property IsSelected() As Boolean
        Get
            Return Me._isSelected
        End Get
        Set(value As Boolean)
            If value <> Me._isSelected Then
                Me._isSelected = value
                Me.OnPropertyChanged("IsSelected")
            End If

        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' With fireParentOrSetting True, a warning under a category under a root raises the name on
    ''' itself, then the category, then the root, and finally on the root controller's
    ''' SettingsViewModel.
    ''' </summary>
    Friend Overridable Sub OnPropertyChanged(propertyName As String, Optional fireParentOrSetting As Boolean = False)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        If fireParentOrSetting Then
            If Parent IsNot Nothing Then
                Parent.OnPropertyChanged(propertyName, True)
            Else
                If _controller IsNot Nothing Then
                    _controller.SettingsViewModel.OnPropertyChanged(propertyName)
                End If
            End If

        End If

    End Sub
End Class
End Namespace
