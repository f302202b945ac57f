' CommonTools is a shared-only toolbox for the engine. It has three kinds of helper. One decides,
' from counts of running LorviLin Office processes, which application should react to
' job-transferred events. Another set covers file system work: a directory check with a timeout,
' recursive copy, lock detection, folder-name normalization and path truncation. The last kind
' tests text for e-mail and number shapes with precompiled regexes, and a nested class reads
' Explorer detail columns through the Shell COM object, using column indices chosen by Windows
' version.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.Threading.Tasks
Imports Shell32
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Processes
Imports LorviLin.ContentRepository.PowerPoint
Imports System.Text.RegularExpressions


Namespace Tools
    Public Class CommonTools
        ''' <summary>
        ''' Requires a digit run, then optionally a separator (captured once) that every later group
        ''' must reuse, then an optional decimal part of one or two digits after a dot or comma; for
        ''' example "1.234.567,89" matches with "." as separator and ",89" as decimals.
        ''' </summary>
        Private Shared ReadOnly _isNumberRegex As New Regex("^\d+ ((?<separateur>[ .,\u00a0]) \d+ )? ( \k<separateur> \d+ )* ( [.,] \d{1,2} )?$", RegexOptions.Compiled Or RegexOptions.IgnorePatternWhitespace)

        ''' <summary>
        ''' Same shape as _isNumberRegex, but the decimal part is mandatory, so "1234" fails while
        ''' "12,34" passes because the optional separator group can be skipped and ",34" taken as
        ''' decimals; the atomic group stops backtracking into the repeated separator groups.
        ''' </summary>
        Private Shared ReadOnly _isDecimalTwoDigitsRegex As New Regex("^\d+ ((?<separateur>[ .,\u00a0]) \d+ )? (?>( \k<separateur> \d+ )*) ( [.,] \d{1,2} )$", RegexOptions.Compiled Or RegexOptions.IgnorePatternWhitespace)

        ''' <summary>
        ''' Thousands groups must be exactly three digits, and the decimal pattern \d{1,2}(\d{2,})?
        ''' accepts any positive number of digits; with IgnorePatternWhitespace the literal spaces
        ''' in the pattern are layout, so the trailing "$ " anchors at the end.
        ''' </summary>
        Private Shared ReadOnly _isDecimalRegex As New Regex(
                "^(?<FirstGroup>\d+) (((?<RepeatedSeparator>[ .,;]) \d{3} )? (?<RepeatedPart>(?>( \k<RepeatedSeparator> \d{3} )*)))? ( (?<DecimalSeparator>[.,]) (\d{1,2} (\d{2,})?))? $ ",
                RegexOptions.Compiled Or RegexOptions.IgnorePatternWhitespace)

        ''' <summary>
        ''' The private constructor blocks instantiation, since every member is Shared.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Returns the ProductVersion of the engine DLL in FileSystem.BinariesFolder;
        ''' FileVersionInfo.GetVersionInfo throws FileNotFoundException when that file is absent.
        ''' </summary>
        Public Shared Function GetCurrentAddinDllVersion() As String
            Dim addInPath = Path.Combine(FileSystem.BinariesFolder, "Jalbera.LorviLin.Engine.dll")
            Dim versionInfo = FileVersionInfo.GetVersionInfo(addInPath)
            Return versionInfo.ProductVersion
        End Function

        ''' <summary>
        ''' A single running LorviLin app always handles the event, and with none running only tests
        ''' get True. With several running, the current app must be the only instance of its type.
        ''' The job starter's app then wins if it is a single instance, otherwise priority decides.
        ''' </summary>
        Public Shared Function CurrentAppShouldHandleJobTransferredEvents(jobStarterApp As OfficeAppType?) As Boolean
            ' Counting is limited to apps started from the current install, so instances launched
            ' from another install do not take part in the decision.
            Dim nbRunningLorviLinApps = OfficeProcesses.CountLorviLinAppsStartedFromCurrentInstall()
            If nbRunningLorviLinApps <= 1 Then
                If nbRunningLorviLinApps = 0 AndAlso Not EnvironmentDetector.IsRunningFromTests Then
                    Log.Error("No LorviLin application running")
                    Return False
                End If
                Return True
            End If

            ' If the current app's type has two or more instances, every one of them returns
            ' False, so duplicated types never claim the event; for example, with one PowerPoint
            ' and two Excel instances, each Excel gets False.
            Dim runningOnlyInstancesAppType = OfficeAppTypeFinder.CurrentAppType
            If Not OnlyOneInstanceOfApplication(runningOnlyInstancesAppType) Then
                Return False
            End If
            ' A Nothing jobStarterApp fails this check and falls through to priority; with the
            ' starter being a single Excel and the current app a single PowerPoint, the result is
            ' False.
            If OnlyOneInstanceOfApplication(jobStarterApp) Then
                Return jobStarterApp.Value = runningOnlyInstancesAppType.Value
            End If
            Return CurrentApplicationHasPriority(runningOnlyInstancesAppType)
        End Function

        Private Shared Function OnlyOneInstanceOfApplication(application As OfficeAppType?) As Boolean
            Return application.HasValue AndAlso OfficeProcesses.CountLorviLinAppsStartedFromCurrentInstall(application.Value) = 1
        End Function

        ''' <summary>
        ''' The order is PowerPoint, then Excel, then Outlook; a higher app blocks a lower one only
        ''' when it runs as exactly one instance, and any other type gets False. For example,
        ''' Outlook alone with two PowerPoint instances and no Excel returns True.
        ''' </summary>
        Private Shared Function CurrentApplicationHasPriority(application As OfficeAppType?) As Boolean
            If application = OfficeAppType.PowerPoint Then
                Return True
            ElseIf application = OfficeAppType.Excel Then
                If Not OnlyOneInstanceOfApplication(OfficeAppType.PowerPoint) Then
                    Return True
                End If
            ElseIf application = OfficeAppType.Outlook Then
                If Not OnlyOneInstanceOfApplication(OfficeAppType.PowerPoint) AndAlso Not OnlyOneInstanceOfApplication(OfficeAppType.Excel) Then
                    Return True
                End If
            End If

            Return False
        End Function

        Public Shared Function DirectoryExists(path As String, Optional timeout As Integer = 2000) As Boolean
            Try
                ' Directory.Exists runs on a pool task so a slow or unreachable network path
                ' cannot block the caller longer than timeout milliseconds; on timeout False is
                ' returned while the task keeps running in the background.
                Dim folderExistingTask = Task.Factory.StartNew(Function() Directory.Exists(path))
                If Not folderExistingTask.Wait(timeout) Then
                    Return False
                End If
                Return folderExistingTask.Result
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Unlike Path.GetDirectoryName, this throws when the path has no DirectorySeparatorChar,
        ''' and it cuts only at that character, so a path using only "/" is rejected.
        ''' </summary>
        Private Shared Function GetDirectoryName(filepath As String) As String
            If (Not filepath.Contains(Path.DirectorySeparatorChar)) Then
                Throw New Exception("Invalid path, no directory separatorChar found")
            End If

            Return filepath.Substring(0, filepath.LastIndexOf(Path.DirectorySeparatorChar))
        End Function

        ''' <summary>
        ''' Existing destination files are overwritten and extra destination files are left alone; a
        ''' missing source makes GetDirectories throw before anything is created.
        ''' </summary>
        Public Shared Sub DirectoryCopy(sourceDirName As String, destDirName As String)
            ' Get the subdirectories for the specified directory.
            Dim dir = New DirectoryInfo(sourceDirName)
            ' The subdirectory list is taken before the destination is created, so a destination
            ' created directly inside the source is not itself copied again.
            Dim dirs = dir.GetDirectories()

            If Not Directory.Exists(destDirName) Then
                Directory.CreateDirectory(destDirName)
            End If

            ' Get the files in the directory and copy them to the new location.
            Dim files = dir.GetFiles()
            For Each file As FileInfo In files
                Dim temppath = Path.Combine(destDirName, file.Name)
                file.CopyTo(temppath, True)
            Next

            ' If copying subdirectories, copy them and their contents to new location.
            For Each subdir In dirs
                Dim temppath = Path.Combine(destDirName, subdir.Name)
                DirectoryCopy(subdir.FullName, temppath)
            Next
        End Sub

        Public Shared Function IsFileOpened(filePath As String) As Boolean
            If File.Exists(filePath) Then
                Try
                    ' FileShare.None makes the open fail with IOException whenever any other
                    ' handle is open, even read-only; other exceptions, such as
                    ' UnauthorizedAccessException, propagate, and the result can change as soon as
                    ' the stream closes.
                    Using stream = File.Open(filePath, FileMode.Open, FileAccess.Read, FileShare.None)
                        ' file is not locked
                        ' be sure to Close the stream right away
                        stream.Close()
                    End Using
                    Return False

                Catch ioex As IOException
                    ' file is locked
                    Return True
                End Try
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Trim last '\' to the file name and add it back
        ''' </summary>
        ''' <param name="fileName">The file name</param>
        ''' <returns>The file name with its last char being '\'</returns>
        Public Shared Function GetCleanFolderName(fileName As String) As String
            ' Null stays null; every trailing backslash is trimmed and exactly one is appended, so
            ' "C:\Temp\\" becomes "C:\Temp\".
            Return If(fileName Is Nothing, Nothing, fileName?.TrimEnd("\"c) & "\")
        End Function

        Public Shared Function StringIsValidEmailAddress(mail As String) As Boolean
            If String.IsNullOrWhiteSpace(mail) Then
                Return False
            End If
            ' Only checks for a single "@" that is neither first nor last, so "a@b" passes while
            ' "@b", "a@" and "a@b@c" fail; the domain part is not validated.
            Dim posArobase = mail.IndexOf("@")
            Return (posArobase > 0 AndAlso posArobase <> mail.Length - 1 AndAlso posArobase = mail.LastIndexOf("@"))
        End Function

        Public Shared Function IsANumber(text As String) As Boolean
            ' Regex.IsMatch throws ArgumentNullException for a null text.
            If _isNumberRegex.IsMatch(text) Then
                Return True
            End If
            Return False
        End Function

        Public Shared Function IsDecimalNumberWithTwoDigits(text As String) As Boolean
            Return _isDecimalTwoDigitsRegex.IsMatch(text)
        End Function

        Public Shared Function IsDecimalNumber(text As String, ByRef indexOfDecimalSeparator As Integer) As Boolean
            ' Set first so callers read -1 whenever the method returns False.
            indexOfDecimalSeparator = -1
            'replace the unicode invisible no break space, by a classic white space
            text = text.Replace(ChrW(160), ChrW(32))
            Dim match = _isDecimalRegex.Match(text)
            If match.Success Then
                Dim decimalSeparatorGroup = match.Groups("DecimalSeparator")
                Dim repeatedSeparatorGroup = match.Groups("RepeatedSeparator")
                Dim firstGroup = match.Groups("FirstGroup")
                Dim repeatedPart = match.Groups("RepeatedPart")
                If decimalSeparatorGroup.Success Then
                    ' Traced: "1.234,5" gives FirstGroup "1", ".234" as a thousands group and ","
                    ' at index 5, so the result is True with 5; "12.5" cannot take ".5" as a
                    ' three-digit group, so "." at index 2 is the decimal separator; a plain
                    ' "1234" matches but returns False.
                    indexOfDecimalSeparator = match.Groups("DecimalSeparator").Index
                ElseIf firstGroup.Length >= 4 AndAlso repeatedSeparatorGroup.Success _
                    AndAlso (repeatedSeparatorGroup.Value = "." OrElse repeatedSeparatorGroup.Value = ",") _
                    AndAlso Not repeatedPart.Success Then
                    indexOfDecimalSeparator = text.LastIndexOfAny(New Char() {","c, "."c})
                End If
            End If
            ' True only when a separator index was recorded, not merely when the regex matched.
            Return indexOfDecimalSeparator >= 0
        End Function

        <DebuggerNonUserCode>
        Public Shared Function IsGoogleDriveFileStreamPath(sharedFolder As String) As Boolean
            Try
                ' A relative path yields an empty root, and a UNC root is refused by the DriveInfo
                ' constructor; both throw and end as False, as does a drive that is not ready when
                ' VolumeLabel is read.
                Dim root As String = Path.GetPathRoot(sharedFolder)
                Dim info As DriveInfo = New DriveInfo(root)
                ' Detection relies only on the volume label containing "google", ignoring case.
                Return info.VolumeLabel.ContainsWithStringComparison("google", StringComparison.OrdinalIgnoreCase)
            Catch ex As Exception
                Return False
            End Try
        End Function

        'Libraries
        Public Class Libraries
            ''' <summary>
            ''' The length threshold used by TruncateOnInvalidFilePath for whole paths.
            ''' </summary>
            Private Const PathInternalLimit As Integer = 230
            ''' <summary>
            ''' Check the length of a file/folder name
            ''' </summary>
            ''' <param name="itemName">The name at check</param>
            ''' <returns>True if the item name is valid</returns>
            Public Shared Function IsItemNameLengthValid(itemName As String) As Boolean
                ' Names longer than 50 characters are rejected; a null name throws
                ' NullReferenceException.
                If itemName.Length > 50 Then
                    Return False
                End If
                Return True
            End Function

            ''' <summary>
            ''' Truncate the name of the file for respecting the invalid path length
            ''' </summary>
            ''' <param name="filepath">the file path to check and truncate if necessary</param>
            ''' <returns>the updated file path</returns>
            Public Shared Function TruncateOnInvalidFilePath(filepath As String) As String
                ' Traced: a 240-character path exceeds the limit by 10; if the name without
                ' extension has 30 characters, its first 10 are dropped, keeping the end of the
                ' name, and the new path is exactly 230 characters long.
                If (filepath.Length > PathInternalLimit) Then
                    Dim shortName As String = Path.GetFileNameWithoutExtension(filepath)
                    If shortName.Length > filepath.Length - PathInternalLimit Then
                        shortName = shortName.Substring(filepath.Length - PathInternalLimit)
                        Dim shortFilePath = GetDirectoryName(filepath) + Path.DirectorySeparatorChar + shortName + Path.GetExtension(filepath)
                        If (Not File.Exists(shortFilePath)) Then
                            filepath = shortFilePath
                        Else
                            ' When truncation would collide with an existing file, or the name is
                            ' too short to absorb the excess, the original long path is returned
                            ' unchanged after logging.
                            Log.Fatal("TruncToValidFilePath: Couldn't truncate the filename :'" + filepath.ToString() + "'because a file with the same name already exists:'" + shortFilePath.ToString() + "'")
                        End If
                    Else
                        Log.Fatal("TruncToValidFilePath: Couldn't truncate the filename :'" + filepath.ToString() + "' because its folder and its extension already exceed the length limit.")
                    End If
                End If
                Return filepath
            End Function

        End Class

        ''' <summary>
        ''' Reads Explorer detail columns of one existing file. The constructor checks the file,
        ''' detects the Windows version once per process and binds the Shell folder and item; each
        ''' property call then queries the Shell again.
        ''' </summary>
        Friend Class ExtendedFileAttributes
            ''' <summary>
            ''' Shared cache in which Unknown means not yet detected; it is read and written without
            ''' locking.
            ''' </summary>
            Private Shared _windowsVersion As WindowsVersion = WindowsVersion.Unknown
            Private _objFolder As Folder
            Private ReadOnly _filepath As String
            Private _objFolderItem As FolderItem

            Public Shared Function GetFileInfo(filepath As String) As ExtendedFileAttributes
                Return New ExtendedFileAttributes(filepath)
            End Function

            Private Sub New(filepath As String)
                _filepath = filepath
                If Not File.Exists(_filepath) Then
                    Throw New ArgumentException("File " + _filepath + " doesn't exist")
                End If
                SetWindowsVersion()
                GetFileAttributes()
            End Sub

            Private Shared Sub SetWindowsVersion()
                ' A detection failure leaves the cache at Unknown, so every later construction
                ' retries detection and throws again.
                If _windowsVersion <> WindowsVersion.Unknown Then Return
                _windowsVersion = WindowsVersionHelper.GetWindowsVersion()
                If _windowsVersion <> WindowsVersion.Unknown Then Return
                Dim osVersionString = OSVersionInfo.VersionString
                Log.Fatal("Couldn't detect OS version: " + osVersionString)
                Throw New Exception("Couldn't detect OS version: " + osVersionString)
            End Sub

            Private Sub GetFileAttributes()
                Dim objShell As Object
                Dim ShellObjectPath As String = "Shell.Application"
                Dim ShellObjectType As Type = Type.GetTypeFromProgID(ShellObjectPath)
                ' objShell is typed Object, so NameSpace is late-bound at run time through the
                ' Shell.Application COM class.
                objShell = Activator.CreateInstance(ShellObjectType)

                Dim strFileName As String = Path.GetFileName(_filepath)
                Dim strFolder As String = _filepath.Replace(strFileName, "")
                _objFolder = objShell.NameSpace(strFolder)
                _objFolderItem = _objFolder.ParseName(strFileName)
            End Sub

            Private Shared Function GetAttributePosition(attributeName As String) As Integer
                ' Name and DateModified use the same column on every listed version, while Pages
                ' moves; an unknown attribute or an unlisted version falls out of the Select to
                ' the logging and throw below.
                Select Case _windowsVersion
                    Case WindowsVersion.WindowsXp
                        Select Case attributeName
                            Case "Name"
                                Return 0
                            Case "DateModified"
                                Return 3
                            Case "Pages"
                                Return 13
                        End Select
                    Case WindowsVersion.Windows7
                        Select Case attributeName
                            Case "Name"
                                Return 0
                            Case "DateModified"
                                Return 3
                            Case "Pages"
                                Return 137
                        End Select
                    Case WindowsVersion.Windows10
                        Select Case attributeName
                            Case "Name"
                                Return 0
                            Case "DateModified"
                                Return 3
                            Case "Pages"
                                Return 148
                        End Select
                    Case WindowsVersion.Windows11
                        Select Case attributeName
                            Case "Name"
                                Return 0
                            Case "DateModified"
                                Return 3
                            Case "Pages"
                                Return 149
                        End Select
                    Case WindowsVersion.Windows12
                        Select Case attributeName
                            Case "Name"
                                Return 0
                            Case "DateModified"
                                Return 3
                            Case "Pages"
                                Return 150
                        End Select

                End Select
                Dim osVersionString = OSVersionInfo.VersionString
                Log.Fatal("Couldn't Find property value: " + attributeName + vbCrLf + "for OS: " + osVersionString)
                Throw New ArgumentException("Couldn't Find property value: " + attributeName + vbCrLf + "for OS: " + osVersionString)
            End Function

            Private Function GetValueOf(attributeName As String) As String
                Dim attributePosition As Integer = GetAttributePosition(attributeName)
                ' The column text is returned as a string and logged on every read, with no
                ' caching between property calls.
                Dim valueOf As String = _objFolder.GetDetailsOf(_objFolderItem, attributePosition)
                Log.Info("Attribute retrieved from file : " + _filepath + vbCrLf + attributeName + "=" + valueOf)
                Return valueOf
            End Function

            Friend ReadOnly Property Name As String
                Get
                    Return GetValueOf("Name")
                End Get
            End Property

            Friend ReadOnly Property DateModified As String
                Get
                    Return GetValueOf("DateModified")
                End Get
            End Property

            Friend ReadOnly Property Pages As Integer
                Get
                    Dim valueOf As String = GetValueOf("Pages")
                    If Not String.IsNullOrEmpty(valueOf) Then
                        ' An empty column gives 0, but a non-numeric value makes Integer.Parse
                        ' throw FormatException.
                        Dim pagesValue = Integer.Parse(valueOf)
                        Return pagesValue
                    End If
                    Return 0
                End Get
            End Property
        End Class
    End Class
End Namespace
