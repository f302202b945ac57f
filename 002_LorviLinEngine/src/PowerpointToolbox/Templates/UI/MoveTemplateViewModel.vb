' Holds the state of a dialog that moves one template from its current repository to another
' destination. The constructor records the template and the repository's name, then builds the
' destination list on a background task while IsLoading is raised. The destinations are the
' general templates repository plus every writeable, template-compatible library root, minus the
' current location. Moving and cancelling both end by setting ShouldBeClosed, whose change
' notification lets the window react.
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Config.UpdateSystem.ConfigurationFromLibraries.Templates
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.PowerPoint.Templates
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Engine.PowerPoint.Templates.Services
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Error

Namespace PowerpointToolbox.Templates.UI
Public Class MoveTemplateViewModel
    Inherits NotifyPropertyChangedBase

    Private ReadOnly _templateRepository As ITemplateRepository

    Private _selectedTemplate As Template
    Private ReadOnly _templateLibraryRootsHelper As TemplateLibraryRootsHelper

    ''' <summary>
    ''' The repository is queried again on every read, so this list is not a snapshot.
    ''' </summary>
    Public ReadOnly Property Templates As List(Of Template)
        Get
            Return _templateRepository.GetAllTemplates.ToList()
        End Get
    End Property

    Public Property SelectedTemplate As Template
        Get
            Return _selectedTemplate
        End Get
        Set(value As Template)
            _selectedTemplate = value
            NotifyPropertyChanged("SelectedTemplate")
        End Set
    End Property

    Public ReadOnly Property SelectedTemplateName As String
        Get
            Return SelectedTemplate.FullName
        End Get
    End Property

    ''' <summary>
    ''' This is set once from the repository's Name, which is also the entry removed from the
    ''' destination choices.
    ''' </summary>
    Public Property SelectedTemplateCurrentLocation As String

    Public Property MoveSuccessful As Boolean = False

    Private _selectedDestination As String

    Public Property SelectedDestination As String
        Get
            Return _selectedDestination
        End Get
        Set(value As String)
            _selectedDestination = value
            NotifyPropertyChanged("SelectedDestination")
        End Set
    End Property

    Public Property Destinations As List(Of String)

    Public Property MoveCommand As ICommand = New ActionCommand(AddressOf MoveTemplate, True, "Move Template")
    Public Property CancelCommand As ICommand = New ActionCommand(AddressOf CloseWindow, True, "Cancel Move Template")

    Private _loading As Boolean = False

    Public Property IsLoading As Boolean
        Get
            Return _loading
        End Get
        Set(value As Boolean)
            _loading = value
            NotifyPropertyChanged("IsLoading")
        End Set
    End Property

    Private _shouldBeClosed As Boolean

    Public Property ShouldBeClosed As Boolean
        Get
            Return _shouldBeClosed
        End Get
        Set(value As Boolean)
            _shouldBeClosed = value
            NotifyPropertyChanged("ShouldBeClosed")
        End Set
    End Property

    Public Sub New(selectedTemplate As Template, templateRepository As ITemplateRepository, templateLibraryRootsHelper As TemplateLibraryRootsHelper)
        _templateRepository = templateRepository
        _templateLibraryRootsHelper = templateLibraryRootsHelper

        Me.SelectedTemplate = selectedTemplate
        Me.SelectedTemplateCurrentLocation = _templateRepository.Name

        ' The constructor returns without waiting, so Destinations stays Nothing until
        ' FillDestinations assigns it.
        Task.Run(AddressOf FillDestinations).FireAndForget(Nothing)
    End Sub

    ''' <summary>
    ''' IsLoading is cleared in Finally so the loading state cannot stick if the lookup throws. If
    ''' it does throw, the exception skips the auto-selection below.
    ''' </summary>
    Private Sub FillDestinations()
        IsLoading = True
        Try
            Destinations = GetPossibleDestinations()
            NotifyPropertyChanged("Destinations")
        Finally
            IsLoading = False
        End Try
        ' When only one choice remains, for example only the general repository, it is preselected
        ' so the user can move straight away.
        If Destinations.Count = 1 Then
            SelectedDestination = Destinations.Single()
            NotifyPropertyChanged("SelectedDestination")
        End If
    End Sub

    Private Function GetPossibleDestinations() As List(Of String)
        Dim destinations = New List(Of String) From {GeneralTemplatesRepository.RepositoryName}

        Dim libraryRoots = _templateLibraryRootsHelper.GetWriteableLibraryRootsCompatibleWithTemplates()
        destinations.AddRange(libraryRoots.Select(Function(l) l.FriendlyName))

        Dim actualLocation = _templateRepository.Name
        ' Remove drops only the first exact string match and leaves the list unchanged when the
        ' current location is not in it.
        destinations.Remove(actualLocation)

        Return destinations
    End Function

    Private Sub MoveTemplate()
        ' With no destination chosen, the command does nothing and the window stays open.
        If SelectedDestination Is Nothing Then Return
        Try
            _templateRepository.Move(SelectedTemplate.ID, SelectedDestination)
            MoveSuccessful = True
            CloseWindow()
        Catch ex As MoveTemplateException
            Dim errorWindow As ErrorWindow = New ErrorWindow(ex.Message, "")
            errorWindow.SaferShowDialogWithOwner()
        End Try
    End Sub

    Private Sub CloseWindow()
        ShouldBeClosed = True
    End Sub

End Class
End Namespace
