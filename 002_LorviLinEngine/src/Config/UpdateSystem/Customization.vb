' Holds the header of an exported customization package (client code, name, engine version, user
' and export date) together with its list of parts. It moves that header between disk, SharePoint
' metadata and the UI. Save writes the header as JSON and the whole object in binary into a
' folder. Load reads a folder back by trying the JSON file, then the binary file, then an older
' XML file, and returns the first that succeeds or Nothing. The compatibility and header-format
' checks compare LorviLinVersion with the running add-in version, so that field must be set before
' those properties are read.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml
Imports System.Xml.Serialization
Imports LorviLin.Common
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Common.OnlineFileStorage
Imports LorviLin.Common.Serialization
Imports LorviLin.Common.SharePoint.Customization
Imports LorviLin.Engine.Config.ClientSettings
Imports LorviLin.Engine.Config.UpdateSystem.Objects.DTOs
Imports LorviLin.Engine.Tools

Namespace Config.UpdateSystem
<Serializable>
<SerializedIn("Content of .LorviLin files (legacy)", Method.bin)>
<SerializedIn("Content of .LorviLin files (4.2.3.0 onwards)", Method.json)>
<XmlInclude(GetType(CustomizationPartPPtTemplate))>
<XmlInclude(GetType(CustomizationPartPptStyles))>
<XmlInclude(GetType(CustomizationPartThumbnails))>
Public Class Customization
    Public Const LorviLinConfigFileExtension As String = ".LorviLin"

    ''' <summary>
    ''' Built for each instance from FileSystem paths; TryClean deletes whichever of these folders
    ''' still exist.
    ''' </summary>
    Private ReadOnly _uselessFolders As List(Of String) = New List(Of String)(
    {
        Common.Config.FileSystem.WordDeprecatedLibrary(True),
        Common.Config.FileSystem.PowerPointDeprecatedSlideLib(True),
        Common.Config.FileSystem.ExcelDeprecatedSheetLibrary(True),
        Common.Config.FileSystem.PowerPointDeprecatedShapeLib(True)
    })

    Public ClientCode As String
    Public Name As String
    Public LorviLinVersion As Version
    Public User As String
    Public ExportDate As Date
    ''' <summary>
    ''' ReadOnly only fixes the reference: each constructor creates the list empty and callers fill
    ''' it. Objects built through LoadJson or LoadOldXml always come back with it empty.
    ''' </summary>
    Public ReadOnly CustomizationParts As List(Of CustomizationPart)
    Public ContainsCustomizationParts As Boolean

    Public Sub New()
        CustomizationParts = New List(Of CustomizationPart)()
        ContainsCustomizationParts = False
    End Sub

    ''' <summary>
    ''' Builds an entry for a file listed in online storage, taking size and file name from the file
    ''' and the header from the SharePoint metadata. New Version throws on a string that is not in
    ''' major.minor[.build[.revision]] form, so a malformed listing fails here.
    ''' </summary>
    Public Sub New(file As IOnlineFileWrapper, customizationInformation As SharePointCustomizationInformation)
        CustomizationParts = New List(Of CustomizationPart)()
        ContainsCustomizationParts = False

        Me.FileName = file.Name
        Me.SizeInBytes = file.Size
        Me.Name = customizationInformation.Name
        Me.User = customizationInformation.User
        Me.ClientCode = customizationInformation.ClientCode
        Me.ExportDate = customizationInformation.ExportDate
        Me.ContainsCustomizationParts = False
        Me.LorviLinVersion = New Version(customizationInformation.LorviLinVersion)
    End Sub

    ''' <summary>
    ''' Used only by LoadJson to rebuild a header from its DTO; the JSON stores no parts, so the
    ''' list starts empty.
    ''' </summary>
    Private Sub New(name As String,
                 user As String,
                 clientCode As String,
                 exportDate As Date,
                 lorviLinVersion As Version)
        CustomizationParts = New List(Of CustomizationPart)()
        ContainsCustomizationParts = False

        Me.Name = name
        Me.User = user
        Me.ClientCode = clientCode
        Me.ExportDate = exportDate
        Me.ContainsCustomizationParts = False
        Me.LorviLinVersion = lorviLinVersion
        Me.CustomizationParts = New List(Of CustomizationPart)()
    End Sub

    ''' <summary>
    ''' Reverse of the SharePoint constructor: FileName, SizeInBytes and Status are not carried
    ''' over, and LorviLinVersion must not be Nothing.
    ''' </summary>
    Public Function ToSharepointCustomization() As SharePointCustomizationInformation
        Dim sharepointCustomization As New SharePointCustomizationInformation(
            Me.Name,
            Me.User,
            Me.ClientCode,
            Me.LorviLinVersion.ToString(),
            Me.ExportDate,
            Me.ContainsCustomizationParts
        )
        Return sharepointCustomization
    End Function

    ''' <summary>
    ''' A folder that does not exist is skipped; failures while deleting are left to
    ''' TrySaferDeleteFolderAndContent.
    ''' </summary>
    Public Sub TryClean()
        For Each oldFolderPath As String In _uselessFolders
            If System.IO.Directory.Exists(oldFolderPath) Then
                Dim oldFolder As New IO.DirectoryInfo(oldFolderPath)
                oldFolder.TrySaferDeleteFolderAndContent()
            End If
        Next
    End Sub

    Public ReadOnly Property UIName As String
        Get
            Return Me.Name
        End Get
    End Property

    Public ReadOnly Property UIUser As String
        Get
            Return Me.User
        End Get
    End Property

    Public ReadOnly Property UIExportDate As Date
        Get
            Return ExportDate
        End Get
    End Property

    Public Property FileName As String
    Public Property Status As UpdateInfoStatus
    Public Property SizeInBytes As Long

    Public ReadOnly Property UIExportDateFormated As String
        Get
            Return ExportDate.ToLocalDisplayableTime()
        End Get
    End Property

    ''' <summary>
    ''' Shows the localized Installed text only for that status; every other status displays as an
    ''' empty string.
    ''' </summary>
    Public ReadOnly Property UIInstalledStatus As String
        Get
            If Me.Status = UpdateInfoStatus.Installed Then
                Return Common.Language.Messages.Instance.CustomizationExchange.Installed
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Requires both a version accepted by CheckCompatibility and a client code equal to the one in
    ''' the client settings.
    ''' </summary>
    Friend ReadOnly Property IsCompatible As Boolean
        Get
            Return CheckCompatibility(LorviLinVersion) _
                AndAlso ClientSettingsHelper.GetClientCode() = ClientCode
        End Get
    End Property

    Private Function CheckCompatibility(customizationVersion As Version) As Boolean
        Dim currentVersion = New Version(CommonTools.GetCurrentAddinDllVersion())

        If customizationVersion > currentVersion Then
            Return currentVersion.Major = customizationVersion.Major
        Else
            Return customizationVersion.Major >= 3
        End If
    End Function

#Region "Import Json .lorvilin"

    Private Shared ReadOnly _newHeaderLorvilinVersion As Version = Version.Parse("4.2.3.0")

    Friend ReadOnly Property HeaderContainsFullOrPartialInformation As Boolean
        Get
            Return LorviLinVersion >= _newHeaderLorvilinVersion _
                   OrElse Common.Config.EnvironmentDetector.IsRunningFromTests
        End Get
    End Property

    Private Const LogInfoHeader As String = "[ConfigUpdate] "

#End Region

#Region "Get downloaded update"
    ''' <summary>
    ''' File names looked for inside a customization folder, in the order Load tries them: JSON
    ''' first, then binary, then the XML format.
    ''' </summary>
    Public Const JsonCustomizationContentFile As String = "Contents.json"
    Public Const CustomizationContentFile As String = "Contents.bin"
    Public Const CustomizationOldContentFile As String = "Version.xml"
#End Region

#Region "Save .lorvilin"

    ''' <summary>
    ''' Writes both files into an existing folder, replacing earlier ones. Errors are logged and
    ''' swallowed, so the caller gets no signal; if the binary write fails, the JSON file already
    ''' written stays.
    ''' </summary>
    Public Sub Save(folder As DirectoryInfo)
        Try
            ' Save content in json for readable information
            Dim versionManager As New JsonFileSerializationService
            ' Only the header goes into the JSON DTO; CustomizationParts survive a round trip only
            ' in the binary file.
            Dim dto = New CustomizationDTO(Me.ClientCode, Me.Name, Me.LorviLinVersion.ToString(), Me.User, Me.ExportDate)
            versionManager.SaveTo(Of CustomizationDTO)(dto, Path.Combine(folder.FullName, JsonCustomizationContentFile))
            LogInfo("Saved customization contents settings in Json")

            ' Save binary for backward compatibility
            Dim formatter As New BinaryFormatter()
            ' FileMode.Create truncates any existing binary file before this whole object graph is
            ' serialized into it.
            Using fs As New FileStream(Path.Combine(folder.FullName, CustomizationContentFile), FileMode.Create,
                                       FileAccess.ReadWrite, FileShare.ReadWrite)
                formatter.Serialize(fs, Me)
            End Using
            LogInfo("Saved customization contents settings in binary format")
        Catch ex As Exception
            Log.Error($"{LogInfoHeader}Couldn't save customization contents settings", ex)
        End Try
    End Sub

#End Region

    Private Shared Sub LogInfo(message As String)
        Log.Info(LogInfoHeader & message)
    End Sub

#Region "Load version"


    ''' <summary>
    ''' Returns Nothing both when the JSON file is missing and when reading or parsing fails, which
    ''' makes Load fall through to the binary format.
    ''' </summary>
    Private Shared Function LoadJson(folder As DirectoryInfo) As Customization
        Try
            LogInfo("Load customization Info json: start")
            If Not File.Exists(Path.Combine(folder.FullName, JsonCustomizationContentFile)) Then
                LogInfo("Load customization Info json: no json found in " & folder.FullName)
                Return Nothing
            End If
            Dim versionManager As New JsonFileSerializationService
            Dim customizationDto As CustomizationDTO =
                    versionManager.LoadFrom(Of CustomizationDTO)(Path.Combine(folder.FullName,
                                                                              JsonCustomizationContentFile))

            Return New Customization(customizationDto.Name, customizationDto.User, customizationDto.ClientCode,
                                     customizationDto.ExportDate, New Version(customizationDto.Version))
        Catch ex As Exception
            Log.Error($"{LogInfoHeader}Load customization Info json: failure", ex)
            Return Nothing
        End Try

    End Function

    Private Shared Function LoadFromBinary(folder As DirectoryInfo) As Customization
        Try
            LogInfo("Load customization Info binary: start")
            If Not File.Exists(Path.Combine(folder.FullName, CustomizationContentFile)) Then
                LogInfo("Load customization Info binary: no binary found in " & folder.FullName)
                Return Nothing
            End If

            Dim formatter As New BinaryFormatter()
            Using fs As New FileStream(Path.Combine(folder.FullName, CustomizationContentFile), FileMode.Open,
                                       FileAccess.Read)
                LogInfo("Load customization Info binary: stream launched " & fs.Name)
                ' Returning inside Using still disposes the stream. A stored object of another
                ' type makes the cast throw, and the Catch turns that into Nothing.
                Return CType(formatter.Deserialize(fs), Customization)
            End Using
        Catch ex As Exception
            Log.Error($"{LogInfoHeader}Load customization Info binary: failure", ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the legacy XML layout. ReadElementString consumes elements strictly in sequence, so
    ''' the child elements must appear in exactly this order under Config; otherwise the read throws
    ''' and Nothing is returned.
    ''' </summary>
    Private Shared Function LoadOldXml(folder As DirectoryInfo) As Customization
        Try
            LogInfo("Load old customization Info xml: start")
            If Not File.Exists(Path.Combine(folder.FullName, CustomizationOldContentFile)) Then
                LogInfo("Load old customization Info xml: no xml found in " & folder.FullName)
                Return Nothing
            End If

            Dim oldCustomization As New Customization()

            Using reader As New XmlTextReader(Path.Combine(folder.FullName, CustomizationOldContentFile))
                ' With no resolver, external DTDs or entities referenced in the file are not
                ' fetched.
                reader.XmlResolver = Nothing
                reader.ReadStartElement("Config")
                oldCustomization.ClientCode = reader.ReadElementString("ClientCode")
                ' CreationDate holds a tick count, which is read as a UTC date.
                oldCustomization.ExportDate = New Date(Convert.ToInt64(reader.ReadElementString("CreationDate")), DateTimeKind.Utc)
                oldCustomization.Name = reader.ReadElementString("Name")
                oldCustomization.LorviLinVersion = New Version(reader.ReadElementString("EngineRev"))
                oldCustomization.User = reader.ReadElementString("User")
                oldCustomization.ContainsCustomizationParts = False
            End Using
            LogInfo("Load old customization Info xml: success")
            Return oldCustomization
        Catch ex As Exception
            Log.Error($"{LogInfoHeader}Load old customization Info xml: failure ", ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Falls back to an in-memory default header built from the current client code, add-in
    ''' version, Windows user and UTC time. Nothing is saved, so the next call rebuilds it.
    ''' </summary>
    Friend Shared Function GetLocalCustomization() As Customization
        Dim localCustomization = Customization.Load(Common.Config.FileSystem.ConfigFolder)
        If localCustomization Is Nothing Then
            localCustomization = New Customization() With {
                .ExportDate = DateTime.Now().ToUniversalTime(),
                .ClientCode = ClientSettingsHelper.GetClientCode(),
                .Name = "Default",
                .LorviLinVersion = New Version(CommonTools.GetCurrentAddinDllVersion()),
                .User = Environment.UserName
            }
        End If
        Return localCustomization
    End Function

    ''' <summary>
    ''' Tries each format in turn and returns the first result that is not Nothing; returns Nothing
    ''' when none of the three files can be read.
    ''' </summary>
    Public Shared Function Load(directory As DirectoryInfo) As Customization
        Dim onlineVersion = LoadJson(directory)

        If onlineVersion IsNot Nothing Then
            LogInfo("Get downloaded Update from Json: success")
            Return onlineVersion
        End If
        LogInfo("Get downloaded Update: none found in json, try old binary file format")

        onlineVersion = LoadFromBinary(directory)
        If onlineVersion IsNot Nothing Then
            Return onlineVersion
        End If

        LogInfo("Get downloaded Update: none found, try old XML file format")
        Return LoadOldXml(directory)
    End Function

#End Region

End Class
End Namespace
