' Builds the Explorer task pane once and then shows it. The first ShowPane call creates the model
' service, the workbook view models, the synchronization and search services and the pane view
' model. It then puts the WPF Pane inside this WinForms host form and wraps the form in a task
' pane collection wrapper. Later calls only set the wrapper visible again. The shared fields keep
' that one wrapper, form and pane across calls.
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Office.Tools
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Excel.ExplorerPane.ModelServices
Imports LorviLin.Engine.Excel.ExplorerPane.ViewModels
Imports LorviLin.Engine.Excel.ExplorerPane.ViewModelServices
Imports LorviLin.Engine.Excel.ExplorerPane.Views
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeApplication
Imports LorviLin.Engine.Tools.TaskPaneWrapper
Imports LorviLin.Engine.Tools.UI

Namespace Excel.ExplorerPane
    <Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
    Friend Class ExplorerPaneHostForm
        Inherits WPFHostForm
        Implements IPaneHost

        ''' <summary>
        ''' Requested pane width, applied once through SetDpiIndependentWidth during initialization.
        ''' </summary>
        Private Const PaneWidth As Integer = 350

        Private Shared _instance As ExplorerPaneHostForm
        Private Shared _pane As Pane
        Private Shared WithEvents _customTaskPaneCollectionWrapper As CustomTaskPaneCollectionWrapper

        Public Shared Function ShowPane(application As IOfficeApplication, customPanes As CustomTaskPaneCollection) As CustomTaskPaneCollectionWrapper
            ' A Nothing wrapper is the only first-use signal, so later calls ignore their
            ' arguments and the pane stays bound to the first application and collection passed.
            If _customTaskPaneCollectionWrapper Is Nothing Then
                InitializeTaskPaneWrapper(application, customPanes)
            End If

            _customTaskPaneCollectionWrapper.Visible = True
            Return _customTaskPaneCollectionWrapper
        End Function

        Private Shared Sub InitializeTaskPaneWrapper(application As IOfficeApplication, customPanes As CustomTaskPaneCollection)
            Dim model = New ExplorerPaneService
            Dim workbookViewModelFactory = New WorkbookViewModelFactory(model)
            ' The view models are created once, and this same collection is shared by the
            ' synchronization service, the search service and the pane view model.
            Dim workbooks = workbookViewModelFactory.CreateViewModels()
            Dim synchronizationService = New SynchronizationService(model, workbooks)
            Dim searchService = New SearchService(workbooks)
            Dim paneViewModel = New PaneViewModel(synchronizationService, searchService, workbooks)

            _pane = New Pane(paneViewModel)
            _instance = New ExplorerPaneHostForm
            ' The WPF Pane becomes the child of the form's WPF host so it can be shown inside the
            ' WinForms task pane.
            _instance.WPFHost.Child = _pane
            _customTaskPaneCollectionWrapper = New CustomTaskPaneCollectionWrapper(application, customPanes, _instance, Messages.ExplorerPane.PaneTitle)
            _customTaskPaneCollectionWrapper.SetDpiIndependentWidth(PaneWidth)

            ' Visibility changes of the task pane are forwarded to the synchronization service;
            ' the handler is attached once because initialization runs once.
            AddHandler _customTaskPaneCollectionWrapper.VisibilityChanged, AddressOf synchronizationService.OnVisibilityChanged
        End Sub

        Public Shared Sub ForcePaneFocus()
            ' The null-conditional call makes this a no-op until ShowPane has built the pane.
            _pane?.ForceFocus()
        End Sub

        Public ReadOnly Property CurrentPane As Windows.Forms.UserControl Implements IPaneHost.CurrentPane
            Get
                ' The wrapper is read without a null check, so ShowPane must have run first;
                ' Nothing is returned when there is no active window pane.
                Return _customTaskPaneCollectionWrapper.ActiveWindowPane?.Control
            End Get
        End Property
    End Class
End Namespace
