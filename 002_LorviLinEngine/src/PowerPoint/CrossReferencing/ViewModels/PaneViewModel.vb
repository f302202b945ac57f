Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Preview
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.CrossReferencing.ViewModels
''' <summary>
''' Root of the panel. Every child gets the same CrossReferenceProvider, so one change there reaches
''' the preview, insert and outline parts.
''' </summary>
Public Class PaneViewModel
    Inherits NotifyPropertyChangedBase

    Private ReadOnly _crossReferenceProvider As ICrossReferenceProvider

    Public ReadOnly Property PreviewTitle As String = CrossReferenceMessages.Preview
    Public ReadOnly Property OutlineTitle As String = CrossReferenceMessages.Outline
    Public ReadOnly Property Preview As PreviewViewModel
    Public ReadOnly Property Outline As Outline.OutlineViewModel
    Public ReadOnly Property InsertViewModel As InsertViewModel
    Public ReadOnly Property OptionsViewModel As OptionsViewModel

    Public ReadOnly Property RefreshCommand As ICommand
        Get
            Return New ActionCommand(AddressOf Refresh)
        End Get
    End Property

    ''' <summary>
    ''' Only raises change notifications, so the preview re-queries the cursor context and the
    ''' outline re-reads Roots.
    ''' </summary>
    Private Sub Refresh()
        Preview.Refresh()
        Outline.Refresh()
    End Sub

#Region "Init"

    Public Sub New()
        _crossReferenceProvider = New CrossReferenceProvider()
        Preview = CreatePreviewViewModel(_crossReferenceProvider)
        Outline = New Outline.DocumentViewModel(_crossReferenceProvider)
        InsertViewModel = New InsertViewModel(_crossReferenceProvider)
        ' Must come after Outline, because its constructor subscribes to the outline's selection
        ' event.
        OptionsViewModel = New OptionsViewModel(Outline)

        ' The handler is never removed, so this pane stays reachable from PresentationManager.
        AddHandler Engine.PowerPoint.EventsManager.PresentationManager.Deactivated, Sub() Refresh()
    End Sub

    Private Shared Function CreatePreviewViewModel(crossReferenceProvider As ICrossReferenceProvider) As PreviewViewModel
        Dim powerpointApplication = Engine.PowerPoint.Application
        Dim contextProvider = New ContextProvider(powerpointApplication)
        Dim viewModel = New PreviewViewModel(contextProvider, crossReferenceProvider)

        Return viewModel
    End Function

#End Region

End Class
End Namespace
