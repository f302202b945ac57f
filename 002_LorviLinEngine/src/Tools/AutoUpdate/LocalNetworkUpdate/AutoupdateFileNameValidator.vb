Imports System.Text.RegularExpressions

Namespace Tools.AutoUpdate.LocalNetworkUpdate
    ''' <summary>
    ''' Reads an update package's file name (without its .zip extension): the version, then
    ''' optionally "_" and the thumbprint of the certificate the package is signed with
    ''' ("8.2.1.0" or "8.2.1.0_AF9AD9F3...").
    ''' </summary>
    Public NotInheritable Class AutoupdateFileNameValidator
        Private Shared ReadOnly FileNamePattern As New Regex("^(?<version>\d+(\.\d+){1,3})(_(?<thumbprint>[0-9A-Fa-f]{40}))?$")

        Private Sub New()
        End Sub

        ''' <summary>
        ''' (valid, version, thumbprint); the thumbprint is empty when the name has none.
        ''' </summary>
        Public Shared Function Validate(fileNameWithoutExtension As String) As Tuple(Of Boolean, String, String)
            Dim match = FileNamePattern.Match(If(fileNameWithoutExtension, ""))
            If Not match.Success Then Return Tuple.Create(False, CStr(Nothing), CStr(Nothing))
            Return Tuple.Create(True, match.Groups("version").Value, match.Groups("thumbprint").Value)
        End Function
    End Class
End Namespace
