' Reads response content from a WebComponents build folder located two levels above the install
' folder, and refuses any path that resolves outside it.
Imports System.IO
Imports LorviLin.Common.Config

Namespace Jsto.Handlers
Public Class TestingRequestResourceHandler
    Inherits RequestResourceHandler


    Protected Overrides Function GetResponseContent(path As String) As Byte()
        Dim buildFolder = System.IO.Path.GetFullPath(System.IO.Path.Combine(FileSystem.InstallFolder, "..", "..", "Jsto", "WebComponents", "build"))
        ' The trailing separator stops sibling folders such as "build2" from passing the prefix
        ' check below.
        Dim buildRoot = buildFolder.TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
        ' Substring(1) drops the leading character, so "/index.html" becomes "index.html"; an
        ' empty path throws here.
        Dim devPath = System.IO.Path.GetFullPath(System.IO.Path.Combine(buildFolder, path.Substring(1)))
        ' Paths that climb out of the build folder with ".." are reported as missing files.
        If Not devPath.StartsWith(buildRoot, StringComparison.OrdinalIgnoreCase) Then
            Throw New FileNotFoundException("Could not find file.", path)
        End If
        Return File.ReadAllBytes(devPath)
    End Function

End Class
End Namespace
