Imports LorviLin.Engine.WordToolbox.SmartCheck

Namespace Settings
    ''' <summary>
    ''' SmartCheck settings read as Settings.X. The space put before a sign such as "[" when
    ''' StandardSpaceBeforeWarning fixes it: a standard space, as StandardSpaceBeforeChecker expects.
    ''' </summary>
    Friend Module SmartCheckSettings
        Friend Property SmartCheckPossibleSurroundingCharacter As PossibleSurroundingCharacter = PossibleSurroundingCharacter.StandardSpace
    End Module
End Namespace
