' A WPF user control that exposes two SolidColorBrush dependency properties, Fill1 and Fill2,
' which callers can set, style or bind in XAML. The constructor loads the control's markup.
Imports System.Windows
Imports System.Windows.Media

Namespace LibraryV2.UI.Tree
''' <summary>
''' Logique d'interaction pour LeafIcon.xaml
''' </summary>
Public Class LeafIcon
    Inherits Controls.UserControl

    ''' <summary>
    ''' The wrapper only forwards to GetValue and SetValue. Bindings and styles reach the registered
    ''' property directly, so logic added here would be skipped.
    ''' </summary>
    Public Property Fill1 As SolidColorBrush
        Get
            Return DirectCast(GetValue(Fill1Property), SolidColorBrush)
        End Get
        Set(value As SolidColorBrush)
            SetValue(Fill1Property, value)
        End Set
    End Property
    ''' <summary>
    ''' Empty metadata gives a null default brush and no change callback.
    ''' </summary>
    Public Shared ReadOnly Fill1Property As DependencyProperty = DependencyProperty.Register("Fill1", GetType(SolidColorBrush), GetType(LeafIcon), New PropertyMetadata())

    Public Property Fill2 As SolidColorBrush
        Get
            Return DirectCast(GetValue(Fill2Property), SolidColorBrush)
        End Get
        Set(value As SolidColorBrush)
            SetValue(Fill2Property, value)
        End Set
    End Property
    Public Shared ReadOnly Fill2Property As DependencyProperty = DependencyProperty.Register("Fill2", GetType(SolidColorBrush), GetType(LeafIcon), New PropertyMetadata())

    ''' <summary>
    ''' Named elements from the markup exist only after InitializeComponent runs.
    ''' </summary>
    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

    End Sub
End Class
End Namespace
