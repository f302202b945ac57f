Option Explicit On
Option Strict On
Option Infer Off

Imports System.Windows.Input

Namespace Tools.LorviLinTheme.Windows.Error
Public Interface IErrorViewModel

  'Best solution: Name "Oops!"
  ReadOnly Property WindowTitle() As String

  'Best solution: Name or subname of the given feature
  ReadOnly Property InnerTitle() As String

  'This part is only displayed when the user selects the deployment part
  ReadOnly Property Details() As String

End Interface

''' <summary>
''' Optional extra for an error view model: an action button with its label.
''' </summary>
Friend Interface IWithAction

  ReadOnly Property DoActionCommand As ICommand

  ReadOnly Property ActionLabel As String

End Interface

''' <summary>
''' Adds a contact-support command to an error view model.
''' </summary>
Friend Interface IWithContactSupport

  ReadOnly Property ContactSupportCommand As ICommand

End Interface
End Namespace
