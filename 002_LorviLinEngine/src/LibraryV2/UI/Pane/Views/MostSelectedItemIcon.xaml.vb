' Icon control exposing two brush dependency properties, Fill1 and Fill2, for its XAML to bind to.
' Both are registered with empty PropertyMetadata, so their default value is Nothing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace LibraryV2.UI.Pane.Views
Public Class MostSelectedItemIcon

    Public Shared ReadOnly Fill1Property As DependencyProperty =
        DependencyProperty.Register("Fill1", GetType(SolidColorBrush), GetType(MostSelectedItemIcon), New PropertyMetadata())

    Public Shared ReadOnly Fill2Property As DependencyProperty =
        DependencyProperty.Register("Fill2", GetType(SolidColorBrush), GetType(MostSelectedItemIcon), New PropertyMetadata())

    ''' <summary>
    ''' The CLR wrapper only forwards to GetValue and SetValue. XAML bindings and styles set the
    ''' dependency property directly, so extra logic placed here would be skipped.
    ''' </summary>
    Public Property Fill1 As SolidColorBrush
        Get
            Return CType(GetValue(Fill1Property), SolidColorBrush)
        End Get
        Set(value As SolidColorBrush)
            SetValue(Fill1Property, value)
        End Set
    End Property

    Public Property Fill2 As SolidColorBrush
        Get
            Return CType(GetValue(Fill2Property), SolidColorBrush)
        End Get
        Set(value As SolidColorBrush)
            SetValue(Fill2Property, value)
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
End Namespace
