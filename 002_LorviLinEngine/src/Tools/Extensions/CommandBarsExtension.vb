' Adds an extension that runs the built-in ClearFormats command through CommandBars.ExecuteMso.
Option Strict On
Imports Microsoft.Office.Core
Namespace Tools.Extensions
Public Module CommandBarsExtension

    <Runtime.CompilerServices.Extension()>
    Public Sub MsoClearFormats(ByRef commandBars As CommandBars)
        commandBars.ExecuteMso("ClearFormats")
    End Sub
End Module
End Namespace
