Option Explicit On
Option Strict On
Option Infer Off


Namespace Tools.LorviLinTheme
''' <summary>
''' Deep is the zero value, so unset fields default to full highlight.
''' </summary>
Public Enum IntensityCode
  ''' <summary>
  ''' The element fully highlighted (background, forecolor...)
  ''' </summary>
  Deep
  ''' <summary>
  ''' Standard element color
  ''' </summary>
  Normal
  ''' <summary>
  ''' Element in hover state, between normal and deep
  ''' </summary>
  Hover
  ''' <summary>
  ''' Slightly highlighted element
  ''' </summary>
  Light
  ''' <summary>
  ''' Element with absolutely no colors
  ''' </summary>
  Clear
  ''' <summary>
  ''' This element cannot be used at the moment
  ''' </summary>
  Disabled
End Enum
End Namespace
