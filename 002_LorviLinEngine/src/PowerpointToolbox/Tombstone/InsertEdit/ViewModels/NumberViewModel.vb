' Numeric field edited as text. It keeps the trimmed input, checks it with TextNumberRule and
' reports a blank entry as no value.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports LorviLin.Common
Imports LorviLin.Engine.PowerpointToolbox.Tombstone.InsertEdit.ValidationRules

Namespace PowerpointToolbox.Tombstone.InsertEdit.ViewModels
Class NumberViewModel
    Inherits InsertEditWithValidationViewModel

    Private _number As String

    ''' <summary>
    ''' Every assignment trims the input and then re-runs validation.
    ''' </summary>
    Public Property Number As String
        Get
            Return _number
        End Get
        Set(value As String)
            _number = Trim(value)
            CheckValidation()
        End Set
    End Property

    ''' <summary>
    ''' Returns the text itself, not a parsed Double.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            If String.IsNullOrWhiteSpace(Number) Then
                Return Nothing
            Else
                Return Number
            End If
        End Get
    End Property

    Public Sub New(fieldName As String,
                   friendlyName As String,
                   isRequired As Boolean,
                   isEditable As Boolean,
                   isVisible As Boolean,
                   callbackOnValidation As IValidationListener,
                   initialValue As Double?)

        MyBase.New(fieldName, friendlyName, isRequired, isEditable, isVisible, callbackOnValidation)

        ' Example: an initial value of 2.5 becomes "2.5" and 3 becomes "3", always with the
        ' invariant decimal point.
        If initialValue.HasValue Then
            _number = TextNumberRule.ConvertToString(initialValue.Value)
        End If

    End Sub

    ''' <summary>
    ''' A blank entry is valid only for optional fields. Otherwise it must parse with invariant
    ''' rules, so "1,5" and "1e3" are rejected.
    ''' </summary>
    Public Overrides Function IsInputValid() As Boolean

        If String.IsNullOrWhiteSpace(_number) Then
            Return Not IsRequired
        Else
            Return TextNumberRule.IsValid(_number)
        End If

    End Function

    Public Overrides ReadOnly Property ValidationDescription As String
        Get
            Return FriendlyFieldName & " - " & Language.Messages.PowerPoint.Tombstone.InsertInDb.NumberValidationError
        End Get
    End Property

End Class
End Namespace
