' Generic callback that receives a value's old and new versions.
Option Explicit On
Option Strict On
Option Infer Off

Namespace WordToolbox.SmartCheck
Public Delegate Sub ValueChangedDelegate(Of T)(oldValue As T, newValue As T)
End Namespace
