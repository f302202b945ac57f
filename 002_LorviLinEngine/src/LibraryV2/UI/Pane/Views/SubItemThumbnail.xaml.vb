' Code-behind for a thumbnail control that exposes four dependency properties for its XAML to
' bind: a nullable highlight flag, a border brush, a bitmap scaling mode and a default icon
' maximum height. Each CLR property simply wraps GetValue and SetValue on its registered field.
Imports System.Windows
Imports System.Windows.Media

Namespace LibraryV2.UI.Pane.Views

Partial public Class SubItemThumbnail

    ''' <summary>
    ''' The Nothing default gives three states: unset, True and False.
    ''' </summary>
    Public Shared ReadOnly IsHighlightedProperty As DependencyProperty =
            DependencyProperty.Register("IsHighlighted", GetType(Boolean?), GetType(SubItemThumbnail),
                                        New PropertyMetadata(Nothing))

    ''' <summary>
    ''' No default is given, so the brush stays Nothing until set.
    ''' </summary>
    Public Shared ReadOnly ThumbnailBorderBrushProperty As DependencyProperty =
            DependencyProperty.Register("ThumbnailBorderBrush", GetType(SolidColorBrush), GetType(SubItemThumbnail),
                                        New PropertyMetadata())

    ''' <summary>
    ''' Unspecified leaves the choice of scaling algorithm to WPF.
    ''' </summary>
    Public Shared ReadOnly ThumbnailScalingModeProperty As DependencyProperty =
            DependencyProperty.Register("ThumbnailScalingMode", GetType(BitmapScalingMode), GetType(SubItemThumbnail),
                                        New PropertyMetadata(BitmapScalingMode.Unspecified))

    ''' <summary>
    ''' No default is given, so WPF uses the Integer default of 0.
    ''' </summary>
    Public Shared ReadOnly DefaultIconMaxHeightProperty As DependencyProperty =
            DependencyProperty.Register("DefaultIconMaxHeight", GetType(Integer), GetType(SubItemThumbnail),
                                        New PropertyMetadata())

    Public Property IsHighlighted As Boolean?
        Get
            Return CType(GetValue(IsHighlightedProperty), Boolean?)
        End Get
        Set (ByVal value As Boolean?)
            SetValue(IsHighlightedProperty, value)
        End Set
    End Property

    Public Property ThumbnailBorderBrush As SolidColorBrush
        Get
            Return CType(GetValue(ThumbnailBorderBrushProperty), SolidColorBrush)
        End Get
        Set (ByVal value As SolidColorBrush)
            SetValue(ThumbnailBorderBrushProperty, value)
        End Set
    End Property

    Public Property ThumbnailScalingMode As BitmapScalingMode
        Get
            ' GetValue returns Object, and the result is converted to the property type
            ' implicitly.
            Return GetValue(ThumbnailScalingModeProperty)
        End Get
        Set (ByVal value As BitmapScalingMode)
            SetValue(ThumbnailScalingModeProperty, value)
        End Set
    End Property

    Public Property DefaultIconMaxHeight As Integer
        Get
            Return GetValue(DefaultIconMaxHeightProperty)
        End Get
        Set (ByVal value As Integer)
            SetValue(DefaultIconMaxHeightProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' InitializeComponent loads the XAML, which must happen before any named element is used.
    ''' </summary>
    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

    End Sub

End Class
End Namespace
