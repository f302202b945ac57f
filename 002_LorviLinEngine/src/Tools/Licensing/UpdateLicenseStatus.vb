' Outcome of a license update: server failure, unchanged, modified or revoked.
Imports System.Reflection

Namespace Tools.Licensing
<Obfuscation(Exclude:=True)>
Public Enum UpdateLicenseStatus
    ServerFailure
    Unchanged
    Modified
    Revoked
End Enum
End Namespace
