Option Explicit On
Option Strict On
Option Infer Off

Imports System.Windows

Namespace WordToolbox.SmartCheck.UI
Public Interface IFixable

  ''' <summary>
  ''' Value passed to Fix; untyped because each fixer defines its own.
  ''' </summary>
  Property FixParameter() As Object

  ''' <summary>
  ''' Fix the warning
  ''' </summary>
  ''' <param name="fixParameters">Fixer-specific parameters.</param>
  ''' <remarks>This is the best way to make transitive fixes happen. If a fixer fixes other ones, the first one can call the others Fix(Nothing) directly</remarks>
  Sub Fix(fixParameters As Object)

  ReadOnly Property IsFixButtonEnabled As Boolean

  ''' <summary>
  ''' A Visibility value, not a Boolean, so it binds directly in WPF.
  ''' </summary>
  ReadOnly Property IsFixButtonVisible As Visibility

End Interface
End Namespace
