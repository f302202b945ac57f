' Code-behind for a header control that exposes five WPF dependency properties so its XAML and a
' parent can bind to them: pending and solved counts, refresh and fix-all commands, and a fix-all
' tooltip. Each CLR property only wraps GetValue/SetValue on its registered property, so binding,
' styling and defaults all go through the dependency property system rather than backing fields.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace PowerpointToolbox.SlideCheck.UI.View
Public Class SubHeader
    Inherits UserControl

    ''' <summary>
    ''' Both counts default to 0 through the metadata until a value is set or bound.
    ''' </summary>
    Public Shared ReadOnly PendingProperty As DependencyProperty = DependencyProperty.Register("Pending", GetType(Integer), GetType(SubHeader), New UIPropertyMetadata(0))
    Public Shared ReadOnly SolvedProperty As DependencyProperty = DependencyProperty.Register("Solved", GetType(Integer), GetType(SubHeader), New UIPropertyMetadata(0))
    ''' <summary>
    ''' The commands default to Nothing until a parent supplies one.
    ''' </summary>
    Public Shared ReadOnly RefreshProperty As DependencyProperty = DependencyProperty.Register("Refresh", GetType(ICommand), GetType(SubHeader), New UIPropertyMetadata(Nothing))
    Public Shared ReadOnly FixAllProperty As DependencyProperty = DependencyProperty.Register("FixAll", GetType(ICommand), GetType(SubHeader), New UIPropertyMetadata(Nothing))
    ''' <summary>
    ''' The tooltip default is read from the localized messages once, when the shared field is
    ''' initialized, so it keeps that text unless the property is later set.
    ''' </summary>
    Public Shared ReadOnly FixAllTooltipProperty As DependencyProperty = DependencyProperty.Register("FixAllTooltip", GetType(String), GetType(SubHeader), New UIPropertyMetadata(Common.Language.Messages.PowerPoint.SlideCheck.FixAll))

    ''' <summary>
    ''' InitializeComponent loads the matching XAML and must run before any element named in that
    ''' markup is used.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Pending As Integer
        Get
            ' CInt unboxes the stored value, which the registration types as Integer.
            Return CInt(GetValue(PendingProperty))
        End Get
        Set(value As Integer)
            SetValue(PendingProperty, value)
        End Set
    End Property

    Public Property Solved As Integer
        Get
            Return CInt(GetValue(SolvedProperty))
        End Get
        Set(value As Integer)
            SetValue(SolvedProperty, value)
        End Set
    End Property

    Public Property FixAll As ICommand
        Get
            Return CType(GetValue(FixAllProperty), ICommand)
        End Get
        Set(value As ICommand)
            SetValue(FixAllProperty, value)
        End Set
    End Property

    Public Property Refresh As ICommand
        Get
            Return CType(GetValue(RefreshProperty), ICommand)
        End Get
        Set(value As ICommand)
            SetValue(RefreshProperty, value)
        End Set
    End Property

    Public Property FixAllTooltip As String
        Get
            Return CStr(GetValue(FixAllTooltipProperty))
        End Get
        Set(value As String)
            SetValue(FixAllTooltipProperty, value)
        End Set
    End Property

End Class
End Namespace
