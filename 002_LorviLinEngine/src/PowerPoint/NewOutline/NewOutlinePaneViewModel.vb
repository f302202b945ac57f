Imports System.Windows.Input
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.CrossReferencing.ViewModels.Outline
Imports LorviLin.Engine.PowerPoint.CrossReferencing.ViewModels.Outline.NodeViewModelDecorators
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.NewOutline
    Public Class NewOutlinePaneViewModel
        Inherits NotifyPropertyChangedBase

        ''' <summary>
        ''' Activating a presentation refreshes the outline (nothing in the suite shows or toggles hidden
        ''' items, so the outline has no such toggle to follow). The handler is never removed.
        ''' </summary>
        Public Sub New(tocProvider As ITocProvider)
            AddHandler Engine.PowerPoint.Application.WindowActivate, Sub(presentation, window) Refresh()

            _Outline = New Global.LorviLin.Engine.NewOutline.NewOutlineViewModel(tocProvider)
        End Sub
        Public ReadOnly Property Outline As OutlineViewModel
        ''' <summary>
        ''' Each read returns a new command object that calls Refresh.
        ''' </summary>
        Public ReadOnly Property RefreshCommand As ICommand
            Get
                Return New ActionCommand(AddressOf Me.Refresh, True, "New Outline pane refresh")
            End Get
        End Property

        Private Sub Refresh()
            Me.Outline.Refresh()

        End Sub

    End Class
End Namespace
