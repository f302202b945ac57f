' Wraps one link and its associated slide as a row in a bulk-resolve list, exposing its name and
' export type read-only, a selection flag for binding, and a command that selects the link's shape
' in the presentation.
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace ExcelExport.ExcelLinkManager.Resolve.BulkResolvePage
    Public Class LinkViewModel
        Inherits NotifyPropertyChangedBase

        Public ReadOnly Link As Repository.LinkWithAssociatedSlide

        Public Sub New(link As Repository.LinkWithAssociatedSlide)
            Me.Link = link
        End Sub

        Private _isSelected As Boolean

        Public Property IsSelected As Boolean
            Get
                Return _isSelected
            End Get
            Set(value As Boolean)
                ' Returning early on an unchanged value means bindings are notified only when the
                ' selection actually flips.
                If _isSelected = value Then Exit Property
                _isSelected = value
                NotifyPropertyChanged("IsSelected")
            End Set
        End Property

        Public ReadOnly Property Name As String
            Get
                Return Link.LorviLinLink.Name
            End Get
        End Property

        Public ReadOnly Property Type As ImportExcel.ExportTypes
            Get
                ' Read from the stored source information on every get, so nothing here is cached.
                Return Link.LorviLinLink.StoredSourceInformation.Id.ExportType
            End Get
        End Property

        ''' <summary>
        ''' Built once per instance and bound to the private handler below.
        ''' </summary>
        Public ReadOnly Property SelectLinkInPresentationCommand As ICommand = New ActionCommand(AddressOf SelectLinkInPresentation, True, "Select link shape")

        Private Sub SelectLinkInPresentation()
            Link.LorviLinLink.SelectLinkInPresentation(Nothing)
        End Sub
    End Class
End Namespace
