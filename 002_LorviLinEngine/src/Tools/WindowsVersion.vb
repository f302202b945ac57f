Namespace Tools
    ''' <summary>
    ''' The Windows releases whose Shell file-detail columns differ (see CommonTools.ExtendedFileAttributes).
    ''' </summary>
    Public Enum WindowsVersion
        Unknown
        WindowsXp
        Windows7
        Windows10
        Windows11
        Windows12
    End Enum

    ''' <summary>
    ''' Detects the running Windows release from the OS version number.
    ''' </summary>
    Public NotInheritable Class WindowsVersionHelper
        ' Windows 11 kept the 10.0 version number; its builds start at 22000.
        Private Const FirstWindows11Build As Integer = 22000

        Private Sub New()
        End Sub

        Public Shared Function GetWindowsVersion() As WindowsVersion
            Return FromVersion(OSVersionInfo.Version)
        End Function

        Public Shared Function FromVersion(version As Version) As WindowsVersion
            If OSVersionInfo.Platform <> PlatformID.Win32NT Then Return WindowsVersion.Unknown
            Select Case True
                Case version.Major = 5 AndAlso version.Minor >= 1
                    Return WindowsVersion.WindowsXp
                Case version.Major = 6
                    ' 6.1 to 6.3 (7, 8, 8.1) share the Windows 7 columns.
                    Return If(version.Minor >= 1, WindowsVersion.Windows7, WindowsVersion.Unknown)
                Case version.Major = 10 AndAlso version.Build >= FirstWindows11Build
                    Return WindowsVersion.Windows11
                Case version.Major = 10
                    Return WindowsVersion.Windows10
                Case Else
                    Return WindowsVersion.Unknown
            End Select
        End Function
    End Class

    ''' <summary>
    ''' The operating system this process runs on.
    ''' </summary>
    Public NotInheritable Class OSVersionInfo
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Version As Version
            Get
                Return Environment.OSVersion.Version
            End Get
        End Property

        Public Shared ReadOnly Property Platform As PlatformID
            Get
                Return Environment.OSVersion.Platform
            End Get
        End Property

        Public Shared ReadOnly Property VersionString As String
            Get
                Return Environment.OSVersion.VersionString
            End Get
        End Property
    End Class
End Namespace
