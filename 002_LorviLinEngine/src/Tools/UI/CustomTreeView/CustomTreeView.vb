' Defines Item, a tree node contract carrying a slide id, a name, a read-only UID, thumbnail and
' picture strings, and a Children list of further Item values. Also defines two Friend enums
' listing text block and header style names.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Windows
Imports System.Windows.Controls
Imports LorviLin.Common

Namespace Tools.UI.CustomTreeView
<System.Reflection.Obfuscation(Exclude:=True)>
Public Interface Item

  Property SlideId() As Integer

  Property Name() As String

  Property Children() As List(Of Item)

  ReadOnly Property UID() As String

  Property Thumbnail() As String

  Property Picture() As String

End Interface
<System.Reflection.Obfuscation(Exclude:=True)>
Friend Enum TextBlockStyles
  tbStyleEmpty
  tbBaseStyle
  tbSeparator
  tbSeparatorLight
End Enum

<System.Reflection.Obfuscation(Exclude:=True)>
Friend Enum HeaderStyles
  HeaderStyleBackground
  HeaderStyleNoBackground
  HeaderStyleNoBackgroundBorder
  HeaderStylePptBackground
End Enum

End Namespace
