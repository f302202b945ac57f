Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports LorviLin.Common
Imports LorviLin.Common.Attributes

Namespace ImportExcel
    ''' <summary>
    ''' We need this class to be serializable but some LorviLinCustomProperties might contain critical data which cannot be serialized easily.
    ''' e.g. Links must contain DaoIds which cannot be serialized. We have to use a StoredSourceInformation which only contains the
    ''' most important information, but we need to unwrap it to know the source name, or to deselect the link.
    ''' 
    ''' We do not store these critical informations here (e.g. ChartsWrapper) because if they are not serialized,
    ''' they are null, and converting them to AdditionalLinkData must be made explicit.
    ''' (e.g. the fact that we serialize a ChartsWrapper in excel doesn't mean that we can convert it
    ''' to AdditionalLinkData, we would then serializa a chart and some data sources as well)
    ''' </summary>
    <Serializable, SerializedIn("Excel charts and ranges")>
    Public Class AdditionalLinkData
        ''' <summary>
        ''' The enum is stored by name rather than by number, so the JSON does not depend on member
        ''' order.
        ''' </summary>
        <JsonConverter(GetType(StringEnumConverter))>
        Public DestinationType As ExportDestination
        Public PowerPointDestination As LorviLinLink.PowerPointExportLastDestination
        Public WordDestination As LorviLinLink.WordExportLastDestination

        ''' <summary>
        ''' Only one destination field is set. Any type other than PowerPoint goes to
        ''' WordDestination.
        ''' </summary>
        Public Sub New(lastDestination As LorviLinLink.IExportLastDestination)
            DestinationType = lastDestination.GetDestinationType()
            If DestinationType = ExportDestination.Powerpoint Then
                PowerPointDestination = lastDestination
            Else
                WordDestination = lastDestination
            End If
        End Sub

        ''' <summary>
        ''' Used by Json.NET; both destinations stay Nothing until they are filled in.
        ''' </summary>
        <JsonConstructor>
        Public Sub New()
        End Sub

        Public Function ToJson() As String
            ' Ignoring nulls leaves the unused destination out of the JSON.
            Return JsonConvert.SerializeObject(Me, New JsonSerializerSettings With {
                .Formatting = Formatting.None,
                .NullValueHandling = NullValueHandling.Ignore
            })
        End Function

        ''' <summary>
        ''' Returns Nothing for malformed or null input, so callers must check the result.
        ''' </summary>
        Public Shared Function FromJson(idString As String) As AdditionalLinkData
            Try
                Return JsonConvert.DeserializeObject(Of AdditionalLinkData)(idString)
            Catch ex As Exception
                Logging.Log.[Error](String.Format("Cannot deserialize AdditionalLinkData {0}: {1}", idString, ex.Message))
                Return Nothing
            End Try
        End Function

        Public Function GetExportLastDestination() As LorviLinLink.IExportLastDestination
            If DestinationType = ExportDestination.Powerpoint Then
                Return PowerPointDestination
            Else
                Return WordDestination
            End If
        End Function

        ''' <summary>
        ''' Overwrites only when the incoming data points to a saved file; otherwise the current
        ''' destination is kept.
        ''' </summary>
        Public Sub UpdateFrom(additionalData As AdditionalLinkData)
            If additionalData.HasSavedFilePath() Then
                DestinationType = additionalData.DestinationType
                PowerPointDestination = additionalData.PowerPointDestination
                WordDestination = additionalData.WordDestination
            End If
        End Sub

        ''' <summary>
        ''' A missing destination counts as having no saved path.
        ''' </summary>
        Private Function HasSavedFilePath() As Boolean
            Dim destination As LorviLinLink.IExportLastDestination = GetExportLastDestination()
            Return destination IsNot Nothing AndAlso destination.HasSavedFilePath()
        End Function
    End Class

End Namespace
