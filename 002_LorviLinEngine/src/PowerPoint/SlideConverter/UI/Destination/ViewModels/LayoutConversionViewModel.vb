' Presents one source-to-target layout conversion as an expandable entry whose target is picked
' from a shared list of layouts. Picking a target writes it straight into the
' LayoutConversionModel and collapses the entry. Expanding an entry first asks the owner to
' collapse every entry, so only one stays open.
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.SlideConverter.Models
Imports LorviLin.Engine.Tools.UI.WPF.Layout

Namespace PowerPoint.SlideConverter.UI.Destination.ViewModels
    Public Class LayoutConversionViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _model As LayoutConversionModel
        Private ReadOnly _collapseAllConversions As Action
        Private _isExpanded As Boolean

        Public Sub New(conversion As LayoutConversionModel, source As LayoutViewModel, availableLayouts As List(Of LayoutViewModel), collapseAllConversions As Action)
            _model = conversion
            _collapseAllConversions = collapseAllConversions
            Me.Source = source
            Me.Choices = availableLayouts
        End Sub

        Public Property IsExpanded As Boolean
            Get
                Return _isExpanded
            End Get
            Set(value As Boolean)
                ' Collapsing all entries before storing the new value leaves exactly this entry
                ' expanded. NotifyAllPropertiesChanged also refreshes Target and the other
                ' properties.
                If value Then
                    _collapseAllConversions.Invoke()
                End If
                _isExpanded = value
                NotifyAllPropertiesChanged()
            End Set
        End Property

        Public ReadOnly Property Source As LayoutViewModel
        Public Property Target As LayoutViewModel
            Get
                ' The target is resolved on every read by full name. Single throws if no choice,
                ' or more than one choice, has the model target's full name.
                Return Choices.Single(Function(targetLayoutVM) targetLayoutVM.Model.HasSameFullNameAs(_model.Target))
            End Get
            Set(value As LayoutViewModel)

                ' A Nothing value is ignored, so a cleared selection keeps the current target.
                If value Is Nothing Then
                    Return
                End If
                _model.Target = value.Model
                IsExpanded = False
            End Set
        End Property
        Public ReadOnly Property Choices As List(Of LayoutViewModel)
    End Class
End Namespace
