' Free-text field. It trims assignments, requires non-blank text only when the field is required,
' and exposes the text as its value.
Option Explicit On
Option Strict On

Imports LorviLin.Common
Imports LorviLin.Engine.PowerpointToolbox.Tombstone.InsertEdit.ValidationRules

Namespace PowerpointToolbox.Tombstone.InsertEdit.ViewModels
Public Class TextViewModel
    Inherits InsertEditWithValidationViewModel

    Private _text As String

    Public Property Text As String
        Get
            Return _text
        End Get
        Set(value As String)
            ' Trimming happens here only. An initial value is stored as given until the user edits
            ' it.
            _text = Trim(value)
            CheckValidation()
        End Set
    End Property
    ''' <summary>
    ''' Unlike NumberViewModel, blank text is returned as is rather than as Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return Text
        End Get
    End Property

    Public Sub New(fieldName As String,
                   friendlyName As String,
                   isRequired As Boolean,
                   isEditable As Boolean,
                   isVisible As Boolean,
                   callbackOnValidation As IValidationListener,
                   initialValue As String)
        MyBase.New(fieldName, friendlyName, isRequired, isEditable, isVisible, callbackOnValidation)
        If initialValue IsNot Nothing Then
            _text = initialValue
        End If
    End Sub

    ''' <summary>
    ''' Optional fields are always valid. Required fields need at least one non-whitespace
    ''' character.
    ''' </summary>
    Public Overrides Function IsInputValid() As Boolean

        Return Not IsRequired OrElse TextNotEmptyRule.IsValid(_text)

    End Function

    Public Overrides ReadOnly Property ValidationDescription As String
        Get
            Return FriendlyFieldName & " - " & Language.Messages.PowerPoint.Tombstone.InsertInDb.ValidationMustNotBeEmptyError
        End Get
    End Property

End Class
End Namespace
