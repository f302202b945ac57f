' Reasons library access can fail: the libraries do not match, no admin was found, or no mail was
' sent.
Namespace Tools.LibraryAccess
Friend Enum LibraryAccessErrorTypes
    MismatchingLibraries
    NoAdminFound
    NoMailHasBeenSent
End Enum
End Namespace
