' Code-behind for a two-thumb range control made of a lower and an upper slider. The range bounds,
' the chosen minimum and maximum, and a drag-completed command are dependency properties. Slider
' moves are clamped so the lower thumb never passes the upper one, then stored as whole numbers in
' CurrentMinValue and CurrentMaxValue. Each of those setters announces the derived
' LowerSliderPosition and UpperSliderPosition alignments, which snap to an edge when a value sits
' on a bound or both values meet.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input

Namespace Tools.UI.WPF
Public Class RangeSlider
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Loaded can fire again when the control is re-added to a visual tree, so this flag keeps the
    ''' ValueChanged handlers from being attached twice.
    ''' </summary>
    Private _hasBeenLoaded As Boolean = False

    ''' <inheritdoc />
    Public Sub New()
        InitializeComponent()
        AddHandler Loaded, AddressOf Slider_Loaded
    End Sub

    Private Sub Slider_Loaded(sender As Object, e As RoutedEventArgs)
        If Not _hasBeenLoaded Then
            _hasBeenLoaded = True
            AddHandler Me.LowerSlider.ValueChanged, AddressOf LowerSlider_ValueChanged
            AddHandler Me.UpperSlider.ValueChanged, AddressOf UpperSlider_ValueChanged
        End If
    End Sub

    Public ReadOnly Property TickFrequecy() As Double
        Get
            ' Splits the range into 100 steps, e.g. Minimum 0 and Maximum 50 give 0.5.
            Return (Maximum - Minimum) / 100
        End Get
    End Property


    ''' <summary>
    ''' Defaults give a 0 to 1 range, and both current values start at 0.
    ''' </summary>
    Public Shared ReadOnly MinimumProperty As DependencyProperty = DependencyProperty.Register("Minimum", GetType(Double), GetType(RangeSlider), New UIPropertyMetadata(CDbl(0)))

    Public Shared ReadOnly MaximumProperty As DependencyProperty = DependencyProperty.Register("Maximum", GetType(Double), GetType(RangeSlider), New UIPropertyMetadata(CDbl(1)))


    Public Shared ReadOnly CurrentMinValueProperty As DependencyProperty = DependencyProperty.Register("CurrentMinValue", GetType(Double), GetType(RangeSlider), New UIPropertyMetadata(CDbl(0)))
    Public Shared ReadOnly CurrentMaxValueProperty As DependencyProperty = DependencyProperty.Register("CurrentMaxValue", GetType(Double), GetType(RangeSlider), New UIPropertyMetadata(CDbl(0)))

    Public Shared ReadOnly DragCompletedCommandProperty As DependencyProperty = DependencyProperty.Register("DragCompletedCommand", GetType(ICommand), GetType(RangeSlider), New UIPropertyMetadata(Nothing))

    ''' <summary>
    '''   Gets or sets the minimum of the range
    ''' </summary>
    Public Property Minimum() As Double
        Get
            Return GetValue(MinimumProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(MinimumProperty, value)
        End Set
    End Property

    ''' <summary>
    '''   Gets or sets the maximum of the range
    ''' </summary>
    Public Property Maximum() As Double
        Get
            Return GetValue(MaximumProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(MaximumProperty, value)
        End Set
    End Property

    ''' <summary>
    '''   Gets or sets the current minimum value
    ''' </summary>
    Public Property CurrentMinValue() As Double
        Get
            Return GetValue(CurrentMinValueProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(CurrentMinValueProperty, value)
            ' Each position depends on both values through the equality check, so both are
            ' announced whenever either value changes.
            NotifyPropertyChanged("LowerSliderPosition")
            NotifyPropertyChanged("UpperSliderPosition")
        End Set
    End Property

    Public Property CurrentMaxValue() As Double
        Get
            Return GetValue(CurrentMaxValueProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(CurrentMaxValueProperty, value)
            NotifyPropertyChanged("LowerSliderPosition")
            NotifyPropertyChanged("UpperSliderPosition")
        End Set
    End Property

    Public Property DragCompletedCommand() As ICommand
        Get
            Return GetValue(DragCompletedCommandProperty)
        End Get
        Set(ByVal value As ICommand)
            SetValue(DragCompletedCommandProperty, value)
        End Set
    End Property

    Public ReadOnly Property LowerSliderPosition() As HorizontalAlignment
        Get
            ' When the two values meet within 1e-7, the thumbs are pushed to opposite edges, lower
            ' Left and upper Right. Otherwise each follows its own value.
            Return If(LorviLin.Common.Helpers.DoubleHelper.AreEqualWithinTolerance(CurrentMinValue, CurrentMaxValue, 0.0000001), (HorizontalAlignment.Left), (AlignmentFromValue(CurrentMinValue)))
        End Get
    End Property

    Public ReadOnly Property UpperSliderPosition() As HorizontalAlignment
        Get
            Return If(LorviLin.Common.Helpers.DoubleHelper.AreEqualWithinTolerance(CurrentMinValue, CurrentMaxValue, 0.0000001), (HorizontalAlignment.Right), (AlignmentFromValue(CurrentMaxValue)))
        End Get
    End Property

    ''' <summary>
    ''' Maps a value to Left when it equals Minimum and to Right when it equals Maximum, both within
    ''' 1e-7, else to Center. With range 0 to 10, 0 gives Left, 10 gives Right and 4 gives Center.
    ''' When Minimum equals Maximum, Left wins.
    ''' </summary>
    Private Function AlignmentFromValue(currentValue As Double) As HorizontalAlignment
        If LorviLin.Common.Helpers.DoubleHelper.AreEqualWithinTolerance(currentValue, Minimum, 0.0000001) Then
            Return HorizontalAlignment.Left
        ElseIf LorviLin.Common.Helpers.DoubleHelper.AreEqualWithinTolerance(currentValue, Maximum, 0.0000001) Then
            Return HorizontalAlignment.Right
        End If
        Return HorizontalAlignment.Center
    End Function

    Private Sub Thumb_OnDragCompleted(sender As Object, e As DragCompletedEventArgs)
        ' Runs the bound command with no parameter, and nothing happens when no command is bound.
        DragCompletedCommand?.Execute(Nothing)
    End Sub

    Private Sub LowerSlider_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))
        ' Clamping to the upper thumb re-enters this handler once if the value moves. The second
        ' pass finds nothing to change.
        LowerSlider.Value = Math.Min(UpperSlider.Value, LowerSlider.Value)
        ' CInt rounds half to even, so 2.5 becomes 2 and 3.5 becomes 4. The stored value is always
        ' whole even when the slider holds a fraction.
        CurrentMinValue = CInt(LowerSlider.Value)
    End Sub

    Private Sub UpperSlider_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))
        UpperSlider.Value = Math.Max(UpperSlider.Value, LowerSlider.Value)
        CurrentMaxValue = CInt(UpperSlider.Value)
        ' Raises PropertyChanged for CurrentMaxValue itself, on top of the position notices
        ' already sent by its setter.
        NotifyPropertyChanged("CurrentMaxValue")
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Feeds the INotifyPropertyChanged event that bindings on the position properties listen to.
    ''' </summary>
    Private Sub NotifyPropertyChanged(prop As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(prop))
    End Sub
End Class
End Namespace
