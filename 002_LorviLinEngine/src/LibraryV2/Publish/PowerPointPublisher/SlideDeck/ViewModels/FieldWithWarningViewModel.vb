Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.LorviLinTheme.Controls

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck.ViewModels
    ''' <summary>
    ''' An editable text field whose text box shows the validation warning. The value it starts
    ''' with is the one HasValueChanged compares against.
    ''' </summary>
    Public Class FieldWithWarningViewModel
        Inherits NotifyPropertyChangedBase
        Implements IFieldWithWarningViewModel

        Private ReadOnly _initialValue As String
        Private _isEditingField As Boolean

        Public Sub New(textBoxViewModel As TextBoxViewModel)
            Me.TextBoxViewModel = textBoxViewModel
            _initialValue = textBoxViewModel.Text
        End Sub

        Public ReadOnly Property TextBoxViewModel As TextBoxViewModel

        Public Property CurrentValue As String Implements IFieldWithWarningViewModel.CurrentValue
            Get
                Return TextBoxViewModel.Text
            End Get
            Set(value As String)
                TextBoxViewModel.Text = value
                NotifyPropertyChanged(NameOf(CurrentValue))
            End Set
        End Property

        Public Property IsEditingField As Boolean Implements IFieldWithWarningViewModel.IsEditingField
            Get
                Return _isEditingField
            End Get
            Set(value As Boolean)
                _isEditingField = value
                NotifyPropertyChanged(NameOf(IsEditingField))
            End Set
        End Property

        Public ReadOnly Property HasValueChanged As Boolean Implements IFieldWithWarningViewModel.HasValueChanged
            Get
                Return _initialValue <> CurrentValue
            End Get
        End Property
    End Class
End Namespace
