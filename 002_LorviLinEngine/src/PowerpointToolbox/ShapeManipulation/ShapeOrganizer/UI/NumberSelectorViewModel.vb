Imports LorviLin.Common.Wpf

Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
    ''' <summary>
    ''' A number field in points. Setting a number raises NumberChanged with it; clearing the field
    ''' raises nothing.
    ''' </summary>
    Public Class NumberSelectorViewModel
        Inherits NotifyPropertyChangedBase
        Implements INumberSelectorViewModel

        Private _numberValue As Double?
        Private _isEditingField As Boolean

        Public Event NumberChanged(newNumberInPoints As Double) Implements INumberSelectorViewModel.NumberChanged

        Public Sub New(numberValue As Double)
            _numberValue = numberValue
        End Sub

        Public Property NumberValue As Double? Implements INumberSelectorViewModel.NumberValue
            Get
                Return _numberValue
            End Get
            Set(value As Double?)
                _numberValue = value
                NotifyPropertyChanged(NameOf(NumberValue))
                If value.HasValue Then RaiseEvent NumberChanged(value.Value)
            End Set
        End Property

        Public Property IsEditingField As Boolean Implements INumberSelectorViewModel.IsEditingField
            Get
                Return _isEditingField
            End Get
            Set(value As Boolean)
                _isEditingField = value
                NotifyPropertyChanged(NameOf(IsEditingField))
            End Set
        End Property
    End Class
End Namespace
