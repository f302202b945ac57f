' Extends the WPF CheckBox with two Boolean dependency properties, DisplaySpinner and
' DisplayMessage, so that styles and bindings can turn extra visuals on and off.
Imports System.Windows

Namespace Settings.Views.Components

    Public Class TeamSettingsCheckbox
        Inherits System.Windows.Controls.CheckBox

        ''' <summary>
        ''' The metadata registers no change callback, so setting either flag has no effect except
        ''' through triggers or bindings that read it.
        ''' </summary>
        Public Shared ReadOnly DisplaySpinnerProperty As DependencyProperty = DependencyProperty.Register("DisplaySpinner", GetType(Boolean), GetType(TeamSettingsCheckbox), New PropertyMetadata())
        Public Shared ReadOnly DisplayMessageProperty As DependencyProperty = DependencyProperty.Register("DisplayMessage", GetType(Boolean), GetType(TeamSettingsCheckbox), New PropertyMetadata())

        ''' <summary>
        ''' The wrappers only call GetValue and SetValue, because XAML and bindings set the value
        ''' through the dependency property and never run the wrapper code.
        ''' </summary>
        Public Property DisplaySpinner As Boolean
            Get
                Return CBool(Me.GetValue(DisplaySpinnerProperty))
            End Get
            Set
                Me.SetValue(DisplaySpinnerProperty, Value)
            End Set
        End Property

        Public Property DisplayMessage As Boolean
            Get
                Return CBool(Me.GetValue(DisplayMessageProperty))
            End Get
            Set
                Me.SetValue(DisplayMessageProperty, Value)
            End Set
        End Property

    End Class

End Namespace
