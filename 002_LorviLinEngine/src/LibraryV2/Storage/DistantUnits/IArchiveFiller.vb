' Writes its content into a ZipArchive supplied by the caller.
Imports System.IO.Compression

Namespace LibraryV2.Storage.DistantUnits
    Public Interface IArchiveFiller
        Sub FillZipArchive(zipArchive As ZipArchive)
    End Interface
End Namespace
