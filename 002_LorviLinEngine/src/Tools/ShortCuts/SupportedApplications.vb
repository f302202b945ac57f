' Application values are numbered explicitly from 1, so the default zero value of this enum
' matches no member.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.ComponentModel.Composition
Imports LorviLin.Common
Imports LorviLin.Common.Attributes

Namespace Tools.ShortCuts
<System.Reflection.Obfuscation(Exclude:=True)>
Public Enum SupportedApplications
  PowerPoint = 1
  Excel = 2
  Word = 3
End Enum
End Namespace
