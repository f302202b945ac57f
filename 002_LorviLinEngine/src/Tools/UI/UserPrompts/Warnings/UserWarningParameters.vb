' Holds the text, title and button setup of one warning for IUserPromptService.Warn. Title and
' text are fixed at construction. Button labels and the cancel-default flag start from defaults
' and are changed through fluent With methods, which edit this instance and return it. Calls can
' therefore be chained, as in New UserWarningParameters(t, b).WithCustomConfirmButtonText(c).
Imports System
Imports System.Windows
Imports System.Windows.Forms
Imports LorviLin.Common
Imports LorviLin.Common.Language

Namespace Tools.UI.UserPrompts.Warnings

    Public Class UserWarningParameters
        Implements IUserWarningParameters

        ''' <summary>
        ''' Defaults are the localized Yes and Cancel texts, read when the instance is created.
        ''' </summary>
        Private _confirmButtonText As String = Messages.Common2.Yes
        Private _cancelButtonText As String = Messages.Common2.Cancel
        ''' <summary>
        ''' There is no alternative button text unless WithCustomAlternativeButtonText is called.
        ''' </summary>
        Private _alternativeButtonText As String = Nothing
        Private _isCancelDefaultButton As Boolean = False


        Public ReadOnly Property Title As String Implements IUserWarningParameters.Title
        Public ReadOnly Property Text As String Implements IUserWarningParameters.Text
        Public ReadOnly Property ConfirmButtonText As String Implements IUserWarningParameters.ConfirmButtonText
            Get
                Return _confirmButtonText
            End Get
        End Property

        Public ReadOnly Property CancelButtonText As String Implements IUserWarningParameters.CancelButtonText
            Get
                Return _cancelButtonText
            End Get
        End Property

        Public ReadOnly Property AlternativeButtonText As String Implements IUserWarningParameters.AlternativeButtonText
            Get
                Return _alternativeButtonText
            End Get
        End Property

        Public ReadOnly Property IsCancelDefaultButton As Boolean Implements IUserWarningParameters.IsCancelDefaultButton
            Get
                Return _isCancelDefaultButton
            End Get
        End Property

        Public Sub New(title As String, text As String)
            Me.Title = title
            Me.Text = text
        End Sub

        ''' <summary>
        ''' Changes this object rather than a copy, so any other holder of the same instance sees
        ''' the new label.
        ''' </summary>
        Public Function WithCustomConfirmButtonText(buttonText As String) As UserWarningParameters

            _confirmButtonText = buttonText
            Return Me

        End Function

        Public Function WithCustomCancelButtonText(buttonText As String) As UserWarningParameters

            _cancelButtonText = buttonText
            Return Me

        End Function

        Public Function WithCustomAlternativeButtonText(buttonText As String) As UserWarningParameters

            _alternativeButtonText = buttonText
            Return Me

        End Function

        ''' <summary>
        ''' True asks the message box to make Cancel its default button instead of the confirmation
        ''' button.
        ''' </summary>
        Public Function WithCancelAsDefaultButton(cancelIsDefaultButton As Boolean) As UserWarningParameters

            _isCancelDefaultButton = cancelIsDefaultButton
            Return Me

        End Function

    End Class

End Namespace
