' Wraps one Container for a bound list, tracking whether it is selected and exposing a border
' brush that follows that state. Selecting it runs the supplied refresh callback and then tells
' the binding that BorderBackground changed, while ShowPreview hands the container's rotated
' rectangle to the owning ArrangeViewModel.
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model
Imports LorviLin.Engine.Tools.Powerpoint

Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
    <System.Reflection.Obfuscation(Exclude:=True, Feature:="default")>
    Public Class ContainerViewModel
        Implements System.ComponentModel.INotifyPropertyChanged
        Private ReadOnly _paneViewModel As ArrangeViewModel
        Private ReadOnly _refreshSolutionAction As Action
        ''' <summary>
        ''' Both dependencies are kept for the instance's lifetime; a Nothing refresh action only
        ''' fails once the item is set to selected.
        ''' </summary>
        Public Sub New(paneViewModel As ArrangeViewModel, rect As Container, refreshSolutionAction As Action)
            _paneViewModel = paneViewModel
            Me.Container = rect
            _refreshSolutionAction = refreshSolutionAction
        End Sub
        Public ReadOnly Property Container As Container
        Private _isSelected As Boolean

        Public Property IsSelected() As Boolean
            Get
                Return _isSelected
            End Get
            Set(value As Boolean)
                _isSelected = value
                ' Only selection triggers a refresh, and setting True again refreshes again
                ' because there is no equality check.
                If _isSelected Then _refreshSolutionAction.Invoke()
                ' Only the derived brush is announced, since BorderBackground is computed from
                ' _isSelected on each read.
                OnPropertyChanged("BorderBackground")
            End Set
        End Property

        Public Sub ShowPreview()
            Dim rectangleWithRotation As RectangleWithRotation = Container.GetRectangleWithRotation()
            _paneViewModel.ShowPreview(rectangleWithRotation)
        End Sub

        Public ReadOnly Property BorderBackground() As System.Windows.Media.Brush
            Get
                If Me._isSelected Then
                    Return ArrangeViewModel.SelectedBrush
                Else
                    Return ArrangeViewModel.TransparentBrush
                End If
            End Get
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        Private Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub

    End Class
End Namespace
