Namespace Tools.Licensing
Public Enum EmailOrigin
    ''' <summary>
    ''' Unknown (0) is the default, so an unset origin is never mistaken for a real source.
    ''' </summary>
    Unknown
    FromUser
    FromLicense 'present in core PPTX files
    FromActiveDirectory
    FromAzureActiveDirectory
    PhonyEmail
End Enum
End Namespace
