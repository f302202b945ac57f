Imports System.IO
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.Engine.Config.ClientSettings
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports Newtonsoft.Json
Imports Xunit

Namespace Core
    Public Class SettingsTests
        ''' <summary>Job: the client settings a customization brings are saved and loaded back.</summary>
        <Fact>
        Public Sub ClientSettingsAreSavedAndLoadedBack()
            Dim file = Path.Combine(Path.GetTempPath(), "Application-" & Guid.NewGuid().ToString("N") & ".bin")
            Try
                Dim settings As New ClientSettings With {.ValidationKey = "key", .ClientCode = "ACME", .DefautRepository = "\\server\custo"}
                settings.DefaultLibraryLocations.Add(New LibraryRootSettings("Slides", "\\server\slides", PathType.UNC))

                ClientSettingsParser.Serialize(settings, file)
                Dim loaded = ClientSettingsParser.Load(file)

                Assert.Equal("ACME", loaded.ClientCode)
                Assert.Equal("\\server\custo", loaded.DefautRepository)
                Dim root = Assert.Single(loaded.DefaultLibraryLocations)
                Assert.Equal("Slides", root.FriendlyName)
                Assert.Equal(PathType.UNC, root.LibraryType)
            Finally
                IO.File.Delete(file)
            End Try
        End Sub

        <Fact>
        Public Sub ClientSettingsWithoutValidationKeyOrFileAreRefused()
            Dim file = Path.Combine(Path.GetTempPath(), "Application-" & Guid.NewGuid().ToString("N") & ".bin")
            Try
                ClientSettingsParser.Serialize(New ClientSettings With {.ClientCode = "ACME"}, file)
                Assert.Throws(Of ErrorMessageException)(Function() ClientSettingsParser.Load(file))
            Finally
                IO.File.Delete(file)
            End Try
            Assert.Throws(Of ErrorMessageException)(Function() ClientSettingsParser.Load(file))
        End Sub

        <Fact>
        Public Sub ALibraryRootReadsItsTypeByNameOrNumberAndDefaultsToSharePoint()
            Dim missing = JsonConvert.DeserializeObject(Of LibraryRootSettings)("{""FriendlyName"":""A"",""UnexpandedPath"":""p""}")
            Dim byName = JsonConvert.DeserializeObject(Of LibraryRootSettings)("{""LibraryType"":""unc""}")
            Dim byNumber = JsonConvert.DeserializeObject(Of LibraryRootSettings)("{""LibraryType"":" & CInt(PathType.AzureBlob) & "}")
            Dim unknown = JsonConvert.DeserializeObject(Of LibraryRootSettings)("{""LibraryType"":""Nowhere""}")

            Assert.Equal(PathType.SharePoint, missing.LibraryType)
            Assert.Equal(PathType.UNC, byName.LibraryType)
            Assert.Equal(PathType.AzureBlob, byNumber.LibraryType)
            Assert.Equal(PathType.SharePoint, unknown.LibraryType)
            Assert.Contains("""LibraryType"":""UNC""", JsonConvert.SerializeObject(byName))
        End Sub
    End Class
End Namespace
