' Converts a serialized Power BI tag string into a PowerBiTag and brings older tag layouts up to
' the current one. TryParseTag reads only the base fields to get the version and rejects a newer
' major version. It then passes the raw string to UpdateTagsIfNeeded, which picks an upgrade
' routine that deserializes it again.
Imports Newtonsoft.Json
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerBiV2.Model.Tag
Imports LorviLin.Engine.PowerBiV2.Service.Interface

Namespace PowerBiV2.Service
    ''' <summary>
    ''' Handle the power BI tag to make it compatible with any version previously deployed
    ''' </summary>
    Friend Class PowerBiTagParser
        Implements IPowerBiTagParser

        Public Function TryParseTag(tag As String) As (Status As IPowerBiTagParser.Status, value As PowerBiTag) Implements IPowerBiTagParser.TryParseTag
            Try
                Dim loadResult As PowerBiTagBase = JsonConvert.DeserializeObject(Of PowerBiTagBase)(tag)
                ' A JSON literal null deserializes to Nothing, and that is reported as Failed.
                If loadResult Is Nothing Then
                    Return (IPowerBiTagParser.Status.Failed, Nothing)
                End If

                Dim currentVersion As New Version(PowerBiTagBase.CurrentVersion)
                Dim tagVersion As New Version(loadResult.Version)

                ' Only the major part is compared. If the current version were 2.0, a 3.0 tag
                ' would be Incompatible, while 2.9 or any 1.x tag would continue.
                If tagVersion.Major > currentVersion.Major Then
                    Return (IPowerBiTagParser.Status.Incompatible, Nothing)
                End If

                Return (IPowerBiTagParser.Status.Success, UpdateTagsIfNeeded(tag, tagVersion))
            Catch ex As Exception
                Log.Error("Failed to parse Power BI tags", ex)
                Return (IPowerBiTagParser.Status.Failed, Nothing)
            End Try
        End Function

        Private Shared Function UpdateTagsIfNeeded(tag As String, tagVersion As Version) As PowerBiTag
            ' Major 2 tags are read as they are. Any other allowed major falls to the minor
            ' switch, so 1.3 goes to UpdateFrom1_2And1_3 and 1.7 is read unchanged.
            If tagVersion.Major = 2 Then Return ParseVisualData(tag)

            Select Case tagVersion.Minor
                Case = 0
                    Return UpdateFrom1_0(tag)
                Case = 1
                    Return UpdateFrom1_1(tag)
                Case 2, 3
                    Return UpdateFrom1_2And1_3(tag)
                Case >= 4
                    Return ParseVisualData(tag)
                Case Else
                    Throw New NotSupportedException($"Invalid tag version: {tagVersion}")
            End Select
        End Function

        Private Shared Function UpdateFrom1_0(tag As String) As PowerBiTag
            Dim loadResult As PowerBiTag = JsonConvert.DeserializeObject(Of PowerBiTag)(tag)

            Dim baseObject As New PowerBiTagBase()
            ' The version comes from a freshly constructed PowerBiTagBase, the type is forced to
            ' Visual, and the configuration is rebuilt through a JSON round trip.
            Dim visualPowerBiTag As PowerBiTag = New PowerBiTag(baseObject.Version, LinkType.Visual, TryParseVisualConfiguration(loadResult.VisualConfiguration), loadResult.VisualMetadata, Nothing)
            visualPowerBiTag.VisualConfiguration.Locale = LanguageDetector.GetPowerBiLanguage()

            Return visualPowerBiTag
        End Function

        Private Shared Function UpdateFrom1_1(tag As String) As PowerBiTag
            Dim loadResult = JsonConvert.DeserializeObject(Of PowerBiTag)(tag)

            loadResult.Version = PowerBiTagBase.CurrentVersion

            ' Only 1.0 and 1.1 tags have their link type forced to Visual; 1.2 and 1.3 keep
            ' theirs.
            loadResult.Type = LinkType.Visual
            loadResult.VisualConfiguration.Locale = LanguageDetector.GetPowerBiLanguage()

            Return loadResult
        End Function

        Private Shared Function UpdateFrom1_2And1_3(tag As String) As PowerBiTag
            Dim loadResult = JsonConvert.DeserializeObject(Of PowerBiTag)(tag)

            loadResult.Version = PowerBiTagBase.CurrentVersion

            loadResult.VisualConfiguration.Locale = LanguageDetector.GetPowerBiLanguage()

            Return loadResult
        End Function

        Private Shared Function ParseVisualData(tag As String) As PowerBiTag
            Dim loadResult = JsonConvert.DeserializeObject(Of PowerBiTag)(tag)
            Return loadResult
        End Function

        Private Shared Function TryParseVisualConfiguration(configuration As EmbeddingConfiguration) As EmbeddingConfiguration
            ' The round trip yields a separate instance with the same JSON-visible values. A
            ' Nothing input comes back as Nothing, so the locale assignment in UpdateFrom1_0
            ' throws and TryParseTag returns Failed.
            Return JsonConvert.DeserializeObject(Of EmbeddingConfiguration)(JsonConvert.SerializeObject(configuration))
        End Function

    End Class
End Namespace
