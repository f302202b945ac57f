' WPF code-behind that registers a string Text dependency property, defaulting to Nothing, and
' loads the control's XAML when constructed.
Imports System.Windows
Imports System.Windows.Markup

Namespace Tools.UI.WPF
Partial Public Class InformationIconWithTooltip

#Region "Fields & Properties"
    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(InformationIconWithTooltip), New UIPropertyMetadata(Nothing))
    Public Property Text As String

#End Region

#Region "Constructors"
    Public Sub New()
        ' Builds the elements defined in XAML; without this call the control shows nothing.
        Me.InitializeComponent()
    End Sub
#End Region

End Class
End Namespace
