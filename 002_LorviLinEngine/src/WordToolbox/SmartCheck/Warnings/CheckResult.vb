Option Explicit On
Option Strict On
Option Infer Off


Namespace WordToolbox.SmartCheck.Warnings
''' <summary>
''' Starts at 1; UnexpectedBehaviour marks a failed check, not a found error.
''' </summary>
Public Enum CheckResult

  ''' <summary>
  ''' Warning is valid/invalid because the strategy found that the document correpond to the warning conditions 
  ''' </summary>
  ErrorDetected = 1

  ''' <summary>
  ''' The document don't need to be fixed
  ''' </summary>
  NoError = 2

  ''' <summary>
  ''' Make the warning clickable with wrong message with this enum
  ''' </summary>
  UnexpectedBehaviour = 3

End Enum
End Namespace
