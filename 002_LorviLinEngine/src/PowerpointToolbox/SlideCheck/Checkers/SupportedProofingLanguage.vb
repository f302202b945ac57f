' Proofing languages the checks handle, with fixed values: English 0 and French 1.
Namespace PowerpointToolbox.SlideCheck.Checkers
Public Enum SupportedProofingLanguage
    English = 0
    French = 1
End Enum
End Namespace
