' An open Office document with its full and short names; CloseIfSaved closes it only when it is
' saved.
Namespace Tools.OfficeWrapper.OfficeApplication
Public Interface IOfficeDocumentWrapper
    ReadOnly Property FullName As String
    ReadOnly Property Name As String
    Sub CloseIfSaved()
End Interface
End Namespace
