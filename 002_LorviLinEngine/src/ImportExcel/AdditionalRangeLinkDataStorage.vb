' Persists an export's last destination in document properties as two string entries per export
' uid: one for the destination kind and one for the file path. It rebuilds an AdditionalLinkData
' from those entries. Both entries are keyed through GetName, so writing and reading agree only
' while that key format stays the same. For PowerPoint the destination entry also carries the
' slide id, so the pair holds everything the link data needs.
Imports LorviLin.Engine.ImportExcel.Helpers

Namespace ImportExcel
    Friend Class AdditionalRangeLinkDataStorage
        Private Const Destination As String = "DESTINATION"
        Private Const Path As String = "PATH"

        ''' <summary>
        ''' Whether the destination entry exists decides the branch: when it is absent both entries
        ''' are added, otherwise both existing values are overwritten. The link data's matching
        ''' destination (PowerPoint or Word) has to be set, because the helpers below read its file
        ''' path and slide id.
        ''' </summary>
        Friend Shared Sub AddOrUpdateEntry(documentProperties As DocumentPropertiesWrapper, exportUid As String, additionalLinkData As AdditionalLinkData)
            Dim destinationEntry As DocumentPropertyWrapper = documentProperties.GetItemOrNothing(GetName(exportUid, AdditionalRangeLinkDataStorage.Destination))
            Dim pathEntry As DocumentPropertyWrapper = documentProperties.GetItemOrNothing(GetName(exportUid, AdditionalRangeLinkDataStorage.Path))
            If destinationEntry Is Nothing Then
                documentProperties.AddString(GetName(exportUid, AdditionalRangeLinkDataStorage.Destination), GetDestinationFromLink(additionalLinkData))
                documentProperties.AddString(GetName(exportUid, AdditionalRangeLinkDataStorage.Path), GetPathFromLink(additionalLinkData))
            Else
                destinationEntry.Value = GetDestinationFromLink(additionalLinkData)
                pathEntry.Value = GetPathFromLink(additionalLinkData)
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing unless both entries are present; otherwise the fresh instance created
        ''' here is filled in and returned.
        ''' </summary>
        Friend Shared Function GetLinkFrom(exportUid As String, documentProperties As DocumentPropertiesWrapper) As AdditionalLinkData
            Dim additionalLinkData As New AdditionalLinkData()
            Dim pathName As String = GetName(exportUid, Path)
            Dim pathEntry As DocumentPropertyWrapper = documentProperties.GetItemOrNothing(pathName)
            Dim destinationName As String = GetName(exportUid, Destination)
            Dim destinationEntry As DocumentPropertyWrapper = documentProperties.GetItemOrNothing(destinationName)

            If destinationEntry IsNot Nothing AndAlso pathEntry IsNot Nothing Then
                Return CreateAdditionalLinkData(destinationEntry, pathEntry, additionalLinkData)
            End If
            Return Nothing
        End Function

        Private Shared Function CreateAdditionalLinkData(destinationEntry As DocumentPropertyWrapper, pathEntry As DocumentPropertyWrapper, additionalLinkData As AdditionalLinkData) As AdditionalLinkData
            ' Parses the value written by GetDestinationFromLink. Example: "Powerpoint, 12" splits
            ' into "Powerpoint" and " 12", and Integer.Parse accepts the leading space, giving
            ' slide id 12. Any first part other than the PowerPoint enum name, such as "Word", is
            ' read as a Word destination.
            Dim parts As String() = destinationEntry.Value.ToString().Split(CChar(","))
            If parts(0) = ExportDestination.Powerpoint.ToString() Then
                Dim id As String = parts(1)
                additionalLinkData.DestinationType = ExportDestination.Powerpoint
                additionalLinkData.PowerPointDestination = New LorviLinLink.PowerPointExportLastDestination(pathEntry.Value, Integer.Parse(id))
            Else
                additionalLinkData.DestinationType = ExportDestination.Word
                additionalLinkData.WordDestination = New LorviLinLink.WordExportLastDestination(pathEntry.Value)
            End If

            Return additionalLinkData
        End Function

        Private Shared Function GetName(exportId As String, field As String) As String
            ' Example: uid "abc" with field PATH gives "LorviLin_abc[PATH]".
            Return String.Format("LorviLin_{0}[{1}]", exportId, field)
        End Function

        ''' <summary>
        ''' Builds the stored destination value. For PowerPoint it is the enum name, a comma, a
        ''' space and the slide id, e.g. "Powerpoint, 12". For Word it is only the enum name.
        ''' </summary>
        Private Shared Function GetDestinationFromLink(additionalLinkData As AdditionalLinkData) As String
            If additionalLinkData.DestinationType = ExportDestination.Powerpoint Then
                Return String.Format("{0}, {1}", additionalLinkData.DestinationType, additionalLinkData.PowerPointDestination.SlideId)
            Else
                Return additionalLinkData.DestinationType.ToString()
            End If
        End Function

        Private Shared Function GetPathFromLink(additionalLinkData As AdditionalLinkData) As String
            If additionalLinkData.DestinationType = ExportDestination.Powerpoint Then
                Return additionalLinkData.PowerPointDestination.FilePath
            Else
                Return additionalLinkData.WordDestination.FilePath
            End If
        End Function
    End Class

End Namespace
