' Backs one check box in the clean window: a label, an optional tooltip and warning, and a checked
' state. Each change of that state is announced both as a property change and through the Toggled
' event.
Imports LorviLin.Common.Wpf

Namespace Excel.Modeling.Clean.ViewModels
    Public Class CleanOperationViewModel
        Inherits NotifyPropertyChangedBase

        ''' <summary>
        ''' Assigning through the property means a True default raises the notification and Toggled
        ''' during construction, before any outside handler can be attached.
        ''' </summary>
        Public Sub New(defaultValue As Boolean, description As String, Optional toolTip As String = Nothing, Optional warning As String = Nothing)
            Me.IsChecked = defaultValue
            Me._Description = description
            Me._ToolTip = toolTip
            Me._Warning = warning
        End Sub

        Private _isChecked As Boolean

        Public Property IsChecked As Boolean
            Get
                Return Me._isChecked
            End Get
            Set(value As Boolean)
                ' Only real changes notify, so setting the same value twice raises nothing the
                ' second time.
                If Me._isChecked <> value Then
                    Me._isChecked = value
                    Me.NotifyPropertiesChanged("IsChecked")
                    RaiseEvent Toggled(value)
                End If
            End Set
        End Property

        Public ReadOnly Property Description As String

        Public ReadOnly Property ToolTip As String

        Public ReadOnly Property Warning As String

        Public Event Toggled(value As Boolean)
    End Class
End Namespace
