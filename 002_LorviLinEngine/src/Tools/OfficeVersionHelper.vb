Imports LorviLin.Common.Enums

Namespace Tools
    ''' <summary>
    ''' The major version of the Office host the add-in runs in (14 = 2010, 15 = 2013, 16 = 2016
    ''' and later).
    ''' </summary>
    Public NotInheritable Class OfficeVersionHelper
        Public Enum EOfficeVersion
            Office2010 = 14
            Office2013 = 15
            Office2016 = 16
        End Enum

        Public Enum OfficeVersion
            V2010 = 14
            V2013 = 15
            V2016 = 16
        End Enum

        Private Shared ReadOnly HostMajorVersion As New Lazy(Of Integer)(AddressOf ReadHostMajorVersion)

        Private Sub New()
        End Sub

        Public Shared Function GetMajorVersionNumber() As OfficeVersions
            Return CType(HostMajorVersion.Value, OfficeVersions)
        End Function

        ''' <summary>
        ''' The major version of a Word application, read from its Version text ("16.0").
        ''' </summary>
        Public Shared Function GetMajorVersionNumberWord(wordApp As Microsoft.Office.Interop.Word.Application) As Integer
            Return MajorOf(wordApp.Version)
        End Function

        Private Shared Function ReadHostMajorVersion() As Integer
            ' The add-in runs inside the Office application, so the process is the host's.
            Return Process.GetCurrentProcess().MainModule.FileVersionInfo.FileMajorPart
        End Function

        Private Shared Function MajorOf(versionText As String) As Integer
            Dim major As Integer
            Integer.TryParse(If(versionText, "").Split("."c)(0), major)
            Return major
        End Function
    End Class
End Namespace
