' Wraps one destination file's links as selectable rows for a bulk update view. The constructor
' builds one LinkViewModel per link, in input order. A row starts selected when its exported data
' ID matches one of the selected links, and it picks up any earlier update result with the same
' ID. Each row's IsSelected change re-raises SelectionCount and SelectAll, so bindings stay
' current. OnlyOneFile is one value shared by all instances and is reported through a static
' event.
Imports System.ComponentModel
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows

Namespace ImportExcel.UpdateAll

    Public Class DestinationFileViewModel
        Inherits NotifyPropertyChangedBase

        ''' <summary>
        ''' The shared event lets bindings on the static OnlyOneFile property get change notices;
        ''' the sender is Nothing because no instance owns the value.
        ''' </summary>
        Public Shared Event StaticPropertyChanged As PropertyChangedEventHandler
        Private Shared Sub NotifyStaticPropertyChanged(propertyName As String)
            RaiseEvent StaticPropertyChanged(Nothing, New PropertyChangedEventArgs(propertyName))
        End Sub

        Public ReadOnly Property FileName As String

        ''' <summary>
        ''' Shared backing field, so setting OnlyOneFile through any instance changes it for every
        ''' instance.
        ''' </summary>
        Private Shared _onlyOneFile As Boolean
        Public Shared Property OnlyOneFile As Boolean
            Set(value As Boolean)
                _onlyOneFile = value
                NotifyStaticPropertyChanged("OnlyOneFile")
            End Set
            Get
                Return _onlyOneFile
            End Get
        End Property

        Public ReadOnly Property LinkViewModels As ObjectModel.ObservableCollection(Of LinkViewModel)

        ''' <summary>
        ''' Counted afresh on each read by filtering LinkViewModels, so nothing raises its change
        ''' automatically; OnLinkViewModelPropertyChanged raises it by hand.
        ''' </summary>
        Public ReadOnly Property SelectionCount As Integer
            Get
                Return SelectedLinkViewModels.Count
            End Get
        End Property
        Public ReadOnly Property SelectedLinks As IEnumerable(Of LorviLinLinkBase)
            Get
                Return SelectedLinkViewModels.Select(Function(vm) vm.Link)
            End Get
        End Property

        ''' <summary>
        ''' Lazy query evaluated again on each enumeration, so it reflects the current IsSelected
        ''' values.
        ''' </summary>
        Public ReadOnly Property SelectedLinkViewModels As IEnumerable(Of LinkViewModel)
            Get
                Return LinkViewModels.Where(Function(link) link.IsSelected)
            End Get
        End Property

        Private ReadOnly Property UnselectedLinkViewModels As IEnumerable(Of LinkViewModel)
            Get
                Return LinkViewModels.Where(Function(link) Not link.IsSelected)
            End Get
        End Property

        Private ReadOnly _modalWindowDisplayer As IModalWindowDisplayer

        Public Sub New(fileName As String, links As List(Of LorviLinLinkBase), selectedLinks As List(Of LorviLinLinkBase), existingResults As Dictionary(Of LorviLinLinkBase, UpdateResultDetail), modalWindowDisplayer As IModalWindowDisplayer)
            ' Keeps only the file or folder name from the given path, for display.
            Me._FileName = fileName.ToStructuredPath.FileOrFolderName
            Me._modalWindowDisplayer = modalWindowDisplayer
            Me._LinkViewModels = New ObjectModel.ObservableCollection(Of LinkViewModel)
            FillLinkViewModels(links, selectedLinks, existingResults)
        End Sub

        Private Sub FillLinkViewModels(links As List(Of LorviLinLinkBase), selectedLorvilinLinks As List(Of LorviLinLinkBase), existingResults As Dictionary(Of LorviLinLinkBase, UpdateResultDetail))
            Dim index As Integer = 0
            For Each link In links
                ' Matching is by ExportedData.ID rather than by reference, so a different object
                ' with the same ID still counts as selected.
                Dim isSelected As Boolean = IsExportShapeSelected(link, selectedLorvilinLinks)
                Dim associatedResults As UpdateResultDetail = GetAssociatedResultIfAny(link, existingResults)
                Dim newLink As LinkViewModel = New LinkViewModel(link, index, isSelected, associatedResults, _modalWindowDisplayer)
                LinkViewModels.Add(newLink)

                ' The handler ties each row's selection to this view model's derived properties
                ' for the row's lifetime.
                AddHandler newLink.PropertyChanged, AddressOf OnLinkViewModelPropertyChanged

                index += 1
            Next
        End Sub

        Private Sub OnLinkViewModelPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            If e.PropertyName = "IsSelected" Then
                Me.NotifyPropertiesChanged("SelectionCount", "SelectAll")
            End If
        End Sub

        Public Property SelectAll As Boolean
            Get
                ' All returns True for an empty collection, so SelectAll reads True when the file
                ' has no links.
                Return Me.LinkViewModels.All(Function(link) link.IsSelected)
            End Get
            Set(value As Boolean)
                ' Each assignment can raise the row's IsSelected change, which re-raises
                ' SelectionCount and SelectAll once per row before the final notice below.
                For Each link In Me.LinkViewModels
                    link.IsSelected = value
                Next
                Me.NotifyPropertyChanged("SelectAll")
            End Set
        End Property


        ''' <summary>
        ''' Renumbers Index from 0 with selected rows first, keeping the original order within each
        ''' group; for rows A, B, C with only C selected, the result is C=0, A=1, B=2.
        ''' </summary>
        Public Sub SetSelectedFirst()
            Dim index As Integer = 0

            For Each link In SelectedLinkViewModels
                link.Index = index
                index += 1
            Next

            For Each link In UnselectedLinkViewModels
                link.Index = index
                index += 1
            Next
        End Sub

        Public Sub ResetAvailableSources()
            For Each link In LinkViewModels
                link.UpdateResultMessage = "-"
            Next
        End Sub

        Private Shared Function IsExportShapeSelected(link As LorviLinLinkBase, selectedLinks As List(Of LorviLinLinkBase)) As Boolean
            Return selectedLinks.Any(Function(selectedLink) selectedLink.ExportedData.ID = link.ExportedData.ID)
        End Function

        Private Shared Function GetAssociatedResultIfAny(link As LorviLinLinkBase, existingResults As Dictionary(Of LorviLinLinkBase, UpdateResultDetail)) As UpdateResultDetail
            ' Keys are matched by ID; SingleOrDefault throws when two results share the ID and
            ' yields the default pair's Value when none matches.
            Return existingResults.SingleOrDefault(Function(r) r.Key.ExportedData.ID = link.ExportedData.ID).Value
        End Function
    End Class
End Namespace
