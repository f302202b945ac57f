' Wraps a file's or directory's full path in a FileSystemPath, which is returned typed as
' StructuredPath.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports LorviLin.Common.Helpers

Namespace Tools.Extensions
Public Module FileSystemInfoExtension

    <Extension>
    Public Function ToStructuredPath(fileInfo As FileSystemInfo) As StructuredPath
        Return New FileSystemPath(fileInfo.FullName)
    End Function

End Module
End Namespace
