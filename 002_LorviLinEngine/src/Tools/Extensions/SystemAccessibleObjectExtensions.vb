' Exposes a SystemAccessibleObject's State as the Accessibility.AccessibleState enum through a
' direct cast, with no check that the value is a defined member.
Imports System.Runtime.CompilerServices
Imports ManagedWinapi.Accessibility
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace Tools.Extensions
Public Module SystemAccessibleObjectExtensions

    ''' <summary>
    ''' Accessible state
    ''' </summary>
    ''' <param name="accessibleObject">Accessible object</param>
    ''' <returns>Accessible state</returns>
    <Extension>
    Public Function AccessibleState(accessibleObject As SystemAccessibleObject) As Accessibility.AccessibleState
        Return CType(accessibleObject.State, Accessibility.AccessibleState)
    End Function

End Module
End Namespace
