' Ways a punctuation-space fix can act: do nothing (0), remove spaces (1), add a non-breaking
' space (2) or add a standard space (3).
Namespace PowerpointToolbox.SlideCheck.Fixers
Public Enum PunctuationSpaceFixerOption
    DoNothing = 0
    RemoveSpaces = 1
    AddNonBreakingSpace = 2
    AddStandardSpace = 3
End Enum
End Namespace
