' Builds XML diagnostic reports. SettingsInfoGenerator writes a snapshot of the effective settings
' (about details, library roots, export options, shared folder path) to a caller's stream, and
' SystemInfoGenerator writes product, .NET, Office and Windows versions plus registered Office
' add-ins. ApplicationInformationCollection gathers the name/version pairs that
' SystemInfoGenerator serialises, and LicenseInformation flattens a license into display strings.
' Both writers produce indented output with character checking off, with a single root element
' whose child sections are written in a fixed order.
Imports System.IO
Imports System.Xml
Imports LorviLin.Common
Imports LorviLin.Common.SystemInformation
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.Settings.ViewModels
Imports LorviLin.Engine.Tools.Licensing

Namespace Support
    ''' <summary>
    ''' Generate is the only public entry; it creates the writer field for each call, and every
    ''' private Write method relies on it, so they work only while Generate runs.
    ''' </summary>
    Public Class SettingsInfoGenerator
        Private _writer As XmlWriter
        Private ReadOnly _settings As Config.AccountSettings.EffectiveSettings.IEffectiveSettings

        Public Sub New(settings As Config.AccountSettings.EffectiveSettings.IEffectiveSettings)
            _settings = settings
        End Sub

        Public Sub Generate(output As Stream)
            Try
                ' The Finally block disposes the writer even when a section throws, which flushes
                ' what was written; the ?. skips disposal when no writer was ever assigned.
                _writer = CreateXmlWriter(output)
                _writer.WriteStartDocument()
                WriteSettingsInformation()
                _writer.WriteEndDocument()
            Finally
                _writer?.Dispose()
            End Try
        End Sub

        Private Shared Function CreateXmlWriter(output As Stream) As XmlWriter
            ' With CheckCharacters off, text containing characters outside the XML range does not
            ' abort the report.
            Dim XmlWriterSettings = New XmlWriterSettings() With {
                .Indent = True,
                .CheckCharacters = False
            }
            Dim writer = XmlWriter.Create(output, XmlWriterSettings)
            Return writer
        End Function

        ''' <summary>
        ''' Sections appear in this fixed order, and the tab sections are read through view models
        ''' built from the same settings object.
        ''' </summary>
        Private Sub WriteSettingsInformation()
            _writer.WriteStartElement("SettingsInformation")
            WriteAboutTabContent(New AboutTabViewModel(_settings))
            WriteLibraryRoots(_settings.LibraryRoots)
            WriteExportTabContent(New ExportSettingsViewModel(_settings))
            WriteCustomizationTab()
            _writer.WriteEndElement()
        End Sub

        Private Sub WriteLibraryRoots(libraryRoots As List(Of LibraryRootSettings))
            _writer.WriteStartElement("LibrarRoots")
            ' An empty list yields an empty element; a Nothing list throws, and Generate's Finally
            ' still disposes the writer.
            libraryRoots.ForEach(AddressOf WriteLibraryRoot)
            _writer.WriteEndElement()
        End Sub

        Private Sub WriteLibraryRoot(libraryRoot As LibraryRootSettings)
            _writer.WriteStartElement("LibraryRoot")
            _writer.WriteElementString("FriendlyName", libraryRoot.FriendlyName)
            _writer.WriteElementString("UnexpandedPath", libraryRoot.UnexpandedPath)
            _writer.WriteEndElement()
        End Sub

        Private Sub WriteAboutTabContent(aboutTabViewModel As AboutTabViewModel)
            _writer.WriteStartElement("About")
            _writer.WriteElementString("LicensedUser", aboutTabViewModel.LicensedUser)
            _writer.WriteElementString("ExpirationDate", aboutTabViewModel.ExpirationDate)
            _writer.WriteElementString("InterfaceLanguage", aboutTabViewModel.Language.SelectedLanguage.ToString())
            _writer.WriteElementString("LorviLinTabPosition", aboutTabViewModel.LorviLinTabPosition.ToString())
            _writer.WriteEndElement()
        End Sub

        Private Sub WriteExportTabContent(exportSettingsViewModel As ExportSettingsViewModel)
            _writer.WriteStartElement("Export")
            _writer.WriteElementString("UseTeamSettings", exportSettingsViewModel.TeamSettingsCheckboxViewModel.UseTeamSettings.ToString())
            _writer.WriteElementString("ResizeRatio", exportSettingsViewModel.ResizeRatio.ToString())
            _writer.WriteElementString("ExportAsPrinted", exportSettingsViewModel.ExportAsPrinted.ToString())
            _writer.WriteElementString("ResizeChartHeight", exportSettingsViewModel.ResizeChartHeight.ToString())
            _writer.WriteElementString("UndoAutoColorOnExport", exportSettingsViewModel.UndoAutocolorOnExport.ToString())
            _writer.WriteElementString("RestoreExcelCommentsVisibility", exportSettingsViewModel.RestoreExcelCommentsVisibility.ToString())
            _writer.WriteElementString("CustomRecolorOnExport", exportSettingsViewModel.CustomRecolorOnExport.ToString())
            ' The sequence element is written only when custom recolor is on, and the flag written
            ' just before tells a reader whether to expect it.
            If exportSettingsViewModel.CustomRecolorOnExport Then
                WriteCustomRecolorSequence(exportSettingsViewModel.RecolorSequence)
            End If
            _writer.WriteElementString("ExportReplaceDestination", exportSettingsViewModel.ExportReplaceDestination.ToString())
            _writer.WriteEndElement()
        End Sub

        Private Sub WriteCustomRecolorSequence(recolorSequence As List(Of ImportExcel.Recolor.UI.Actions.ActionViewModel))
            _writer.WriteStartElement("RecolorSequence")
            recolorSequence.ForEach(AddressOf WriteActionViewModel)
            _writer.WriteEndElement()
        End Sub

        Private Sub WriteActionViewModel(actionViewModel As ImportExcel.Recolor.UI.Actions.ActionViewModel)
            _writer.WriteStartElement("RecolorAction")
            _writer.WriteElementString("FirstDescription", actionViewModel.DescriptionFirstPart)
            _writer.WriteElementString("FirstColor", actionViewModel.FirstBrush.Color.ToString())
            _writer.WriteElementString("SecondColor", actionViewModel.DestBrush.Color.ToString())
            _writer.WriteEndElement()
        End Sub

        Private Sub WriteCustomizationTab()
            _writer.WriteStartElement("Customization")
            ' The only customization value is RepositoryPath, written under the name
            ' SharedFolderPath.
            _writer.WriteElementString("SharedFolderPath", _settings.RepositoryPath)
            _writer.WriteEndElement()
        End Sub


    End Class

    ''' <summary>
    ''' All three strings are computed once in the constructor, so later license changes are not
    ''' reflected.
    ''' </summary>
    Public Class LicenseInformation
        Public ReadOnly Property UserName As String
        Public ReadOnly Property ExpirationDate As String
        Public ReadOnly Property Options As String

        Public Sub New(license As CryptoLicenseWrapper)
            UserName = license.UserData
            ' ToShortDateString follows the current culture, so the same date can be formatted
            ' differently on different machines.
            ExpirationDate = license.DateExpires.ToShortDateString()
            Options = GetActiveOptions(license)
        End Sub

        Private Function GetActiveOptions(license As CryptoLicenseWrapper) As String
            Dim activeOptions = New Text.StringBuilder()
            ' Every LicensingOptions value is tested; the HashSet collapses members that share a
            ' numeric value, so such a value is checked and listed once.
            Dim totalOptions = New HashSet(Of LicensingOptions)(CType([Enum].GetValues(GetType(LicensingOptions)), IEnumerable(Of LicensingOptions)))
            For Each [option] In totalOptions
                If license.IsOptionActive([option]) Then
                    ' A separator precedes every name but the first, so two active options give
                    ' "A, B" and none gives an empty string.
                    If activeOptions.Length > 0 Then
                        activeOptions.Append(", ")
                    End If

                    activeOptions.Append($"{[Enum].GetName(GetType(LicensingOptions), [option])}")
                End If
            Next

            Return activeOptions.ToString()
        End Function
    End Class

    ''' <summary>
    ''' Immutable name/version pair; the constructor assigns the read-only auto-properties through
    ''' their backing fields.
    ''' </summary>
    Public Class ApplicationInformation


        Public ReadOnly Property Name As String
        Public ReadOnly Property Version As String

        Public Sub New(name As String, version As String)
            _Name = name
            _Version = version
        End Sub
    End Class

    Public Class ApplicationInformationCollection
        ''' <summary>
        ''' Created with the instance and filled by GatherSystemInformation, which returns this same
        ''' collection rather than a copy.
        ''' </summary>
        Private Property SystemInfos As New ObjectModel.ObservableCollection(Of ApplicationInformation)

        Public Function GatherSystemInformation() As ObjectModel.ObservableCollection(Of ApplicationInformation)
            ' Parsed outside the Try, so an unparseable DLL version string ends the method before
            ' any row is added.
            Dim unexpectedVersion = New Version(Tools.CommonTools.GetCurrentAddinDllVersion())

            Try
                Dim clientSettings = Config.ClientSettings.ClientSettingsHelper.GetInstance()
                Dim clientCode = clientSettings.ClientCode
                Dim validationKey = clientSettings.ValidationKey
                ' Rows are added in the order product, .NET, Office, Windows, which is the order
                ' SystemInfoGenerator writes them.
                SystemInfos.Add(New ApplicationInformation("LorviLin version", $"{unexpectedVersion} ({clientCode} - {validationKey})"))
            Catch ex As Exception
                ' A client settings failure still produces the product row, with the error message
                ' in the parentheses in place of the code and key, and the error is logged.
                SystemInfos.Add(New ApplicationInformation("LorviLin version", $"{unexpectedVersion} ({ex.Message})"))
                Logging.Log.Error(ex.Message, Nothing, "GetClientSettings-ClientCode-ValidationKey")
            End Try

            ' The remaining rows are not guarded, so a failure here propagates to the caller.
            Dim netVersion = New ApplicationInformation(".NET version", DotNetVersionFinder.GetDotNetVersionFromRegistry())
            SystemInfos.Add(netVersion)

            Dim officeVersion = New ApplicationInformation("Office version", Tools.UserInfo.GetCurrentInstance().OfficeVersion)
            SystemInfos.Add(officeVersion)

            Dim windowsVersion = New ApplicationInformation("Windows version", OperatingSystemVersionFinder.GetOSVersion())
            SystemInfos.Add(windowsVersion)

            Return SystemInfos
        End Function

    End Class

    Public Class SystemInfoGenerator
        ''' <summary>
        ''' System details are gathered before the writer opens; an add-in lookup failure is logged
        ''' and only that section is dropped.
        ''' </summary>
        Public Shared Sub GenerateSystemInfosFile(output As Stream)
            Dim GetSystemInfos As New ApplicationInformationCollection()
            Dim infoCollection = GetSystemInfos.GatherSystemInformation()

            Dim registryKeys = New RegistryKeyCollection()
            Dim officeAddins As ObjectModel.ObservableCollection(Of VSTOKeys.RegistryKey) = Nothing
            Try
                officeAddins = registryKeys.GetOfficeAddinsInRegistry()
            Catch ex As Exception
                Logging.Log.Error("Error finding office addins: " & ex.Message, Nothing, NameOf(GenerateSystemInfosFile))

            End Try


            Dim XmlWriterSettings = New XmlWriterSettings() With {
                .Indent = True,
                .CheckCharacters = False
            }
            ' The writer is disposed at the end of the Using block, and the caller's stream is
            ' left open because CloseOutput keeps its default.
            Using writer = XmlWriter.Create(output, XmlWriterSettings)
                writer.WriteStartDocument()
                writer.WriteStartElement("Information")

                WriteSystemInfos(infoCollection, writer)

                ' The Office_Addins section is omitted entirely when the registry lookup failed.
                If officeAddins IsNot Nothing Then WriteOfficeAddins(officeAddins, writer)

                writer.WriteEndElement()
                writer.WriteEndDocument()

            End Using
        End Sub

        Private Shared Sub WriteSystemInfos(infoCollection As ObjectModel.ObservableCollection(Of ApplicationInformation), writer As XmlWriter)
            writer.WriteStartElement("System_Information")
            For Each item In infoCollection
                writer.WriteStartElement("SystemInfo")
                writer.WriteElementString("Name", item.Name)
                writer.WriteElementString("Version", item.Version)
                writer.WriteEndElement()
            Next

            writer.WriteEndElement()
        End Sub

        Private Shared Sub WriteOfficeAddins(keysCollection As ObjectModel.ObservableCollection(Of VSTOKeys.RegistryKey), writer As XmlWriter)
            writer.WriteStartElement("Office_Addins")

            For Each key As VSTOKeys.RegistryKey In keysCollection
                ' The element name is each key's OfficeApplication text, so it must be a valid XML
                ' name; this call sits outside the Try, so a failure here ends the report.
                writer.WriteStartElement($"{key.OfficeApplication}")
                Try
                    writer.WriteElementString("Name", key.AddinFriendlyName)
                    writer.WriteElementString("LoadBehavior", key.LoadBehaviorName)
                    writer.WriteElementString("FullPath", key.FullPath)
                Catch ex As Exception
                    writer.WriteElementString("Error", ex.Message)
                Finally
                    ' Closing the element in Finally keeps the nesting balanced whether or not the
                    ' properties were read.
                    writer.WriteEndElement()
                End Try

            Next

            writer.WriteEndElement()
        End Sub

    End Class
End Namespace
