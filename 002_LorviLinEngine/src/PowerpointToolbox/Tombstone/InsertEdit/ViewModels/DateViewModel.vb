' Edits a date field. Changing the date runs validation and notifies the listener. A required
' field without a date is invalid, and only required fields show a watermark hint in the picker.
Imports LorviLin.Common.Language

Namespace PowerpointToolbox.Tombstone.InsertEdit.ViewModels

    Public Class DateViewModel
        Inherits InsertEditWithValidationViewModel


        Private _selectedDate As Date?

        Public ReadOnly Property DatePickerWatermark As String
            Get
                ' Optional fields show no hint, so an empty picker reads as deliberately unset.
                If IsRequired Then Return Messages.PowerPoint.Tombstone.InsertInDb.DatePickerWatermark
                Return String.Empty
            End Get
        End Property

        Public Overrides ReadOnly Property Value As Object
            Get
                Return SelectedDate
            End Get
        End Property

        Public Property SelectedDate As Date?
            Get
                Return _selectedDate
            End Get
            Set(ByVal value As Date?)
                ' The date is stored before validation; an invalid value stays stored even if
                ' CheckValidation throws.
                _selectedDate = value
                CheckValidation()
            End Set
        End Property

        Public Sub New(fieldName As String, friendlyName As String, isRequired As Boolean, isEditable As Boolean, isVisible As Boolean, callbackOnValidation As IValidationListener, initialValue As Date?)
            MyBase.New(fieldName, friendlyName, isRequired, isEditable, isVisible, callbackOnValidation)
            ' The backing field is set directly, so no validation or listener notification happens
            ' during construction.
            If initialValue.HasValue Then _selectedDate = initialValue
        End Sub

        Public Overrides Function IsInputValid() As Boolean
            ' Optional fields accept a missing date.
            Return If(IsRequired, SelectedDate.HasValue, True)
        End Function

        Public Overrides ReadOnly Property ValidationDescription As String
            Get
                Return FriendlyFieldName + " - " + Messages.PowerPoint.Tombstone.InsertInDb.ValidationMustNotBeEmptyError
            End Get
        End Property

    End Class
End Namespace
