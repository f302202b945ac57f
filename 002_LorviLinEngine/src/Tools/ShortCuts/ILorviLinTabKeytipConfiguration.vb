Option Explicit On
Option Strict On
Option Infer Off

Namespace Tools.ShortCuts
Public Interface ILorviLinTabKeytipConfiguration
  ''' <summary>
  ''' Assigns the keytip used to reach the LorviLin ribbon tab.
  ''' </summary>
  Sub SetLorviLinTabKeytip()
End Interface
End Namespace
