' Assembles the cross-reference pane from a TOC provider. The outline comes first. The options
' listen to it, and one cross-reference provider combines the options (format) with a slide
' provider over the outline. The preview and insert view models share that provider, so a
' selection or format change reaches both. Refresh re-announces the preview contexts and the
' outline roots.
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Preview
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.CrossReferencing.ViewModels
Public Class PaneViewModel
    Inherits NotifyPropertyChangedBase

    Private ReadOnly _crossReferenceProvider As ICrossReferenceProvider

    Public ReadOnly Property PreviewTitle As String = Messages.CrossReferencing.Preview
    Public ReadOnly Property OutlineTitle As String = Messages.CrossReferencing.InsertReferenceTo
    Public ReadOnly Property Preview As PreviewViewModel
    Public ReadOnly Property Outline As Outline.OutlineViewModel
    Public ReadOnly Property InsertViewModel As InsertViewModel
    Public ReadOnly Property OptionsViewModel As OptionsViewModel

    Public ReadOnly Property RefreshCommand As ICommand
        Get
            ' A new command is created on every read, and each one simply calls Refresh.
            Return New ActionCommand(Sub(o) Refresh(), True, "Cross-reference pane refresh")
        End Get
    End Property

    ''' <summary>
    ''' Refreshes the preview first, then the outline. Neither one rebuilds the provider or the
    ''' options.
    ''' </summary>
    Private Sub Refresh()
        Preview.Refresh()
        Outline.Refresh()
    End Sub

#Region "Init"

    ''' <summary>
    ''' The construction order is required. Options need Outline, the provider needs both, and
    ''' Preview and InsertViewModel need the provider.
    ''' </summary>
    Public Sub New(tocProvider As ITocProvider)
        Outline = New Outline.CrossReferenceOutlineViewModel(tocProvider)
        OptionsViewModel = New OptionsViewModel(Outline)
        _crossReferenceProvider = New CrossReferenceProvider(OptionsViewModel, New Outline.ReferenceableSlideProvider(Outline))
        Preview = CreatePreviewViewModel(_crossReferenceProvider)
        InsertViewModel = New InsertViewModel(_crossReferenceProvider)

        ' Refreshed each time a presentation window is deactivated. The handler is never removed,
        ' so this pane stays reachable from the PowerPoint application.
        AddHandler Engine.PowerPoint.Application.WindowDeactivate, Sub(presentation, window) Refresh()
    End Sub

    ''' <summary>
    ''' The preview's surrounding text comes from the running PowerPoint application through a
    ''' ContextProvider.
    ''' </summary>
    Private Shared Function CreatePreviewViewModel(crossReferenceProvider As ICrossReferenceProvider) As PreviewViewModel
        Dim powerpointApplication = Engine.PowerPoint.Application
        Dim contextProvider = New ContextProvider(powerpointApplication)
        Dim viewModel = New PreviewViewModel(contextProvider, crossReferenceProvider)

        Return viewModel
    End Function

#End Region

End Class
End Namespace
