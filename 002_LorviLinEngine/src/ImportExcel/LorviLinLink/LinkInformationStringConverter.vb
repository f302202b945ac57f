' Serializes a link's stored information into one delimited string and reads it back.
' ImportInfoToString joins the fields with "#_#", starting with a separator, then adds the sheet
' id and any additional source information after "#-#". FillLinkInfoFromString first calls
' ExtractAditionalFields to cut off that "#-#" tail. It then splits the rest on "#_#" and assigns
' fields by position, accepting strings that stop early.
Namespace ImportExcel.LorviLinLink
    Friend Class LinkInformationStringConverter
        Public Const InitialSeparator = "#_#"
        Private Const AdditionalFieldsSeparator = "#-#"
        Public Shared Function ImportInfoToString(linkInfo As LinkStoredInformation) As String
            ' The leading separator leaves element 0 empty after a split, so readers take fields
            ' from index 1. The sheet-id separator is written even when SheetId is empty, but the
            ' additional-information part is left out when empty.
            Return InitialSeparator _
                   & Convert.ToString(linkInfo.Id.ExportType) & InitialSeparator _
                   & linkInfo.Id.StrLastExportDate & InitialSeparator _
                   & linkInfo.Id.Uid & InitialSeparator _
                   & linkInfo.SourceWbPath & InitialSeparator _
                   & linkInfo.UserName & InitialSeparator _
                   & linkInfo.SourceName & InitialSeparator _
                   & linkInfo.Id.Uid2 & InitialSeparator _
                   & Convert.ToString(linkInfo.NoResizeOnUpdate) & InitialSeparator _
                   & linkInfo.HiddenRangeGuid _
                   & AdditionalFieldsSeparator _
                   & linkInfo.SheetId _
                   & If(String.IsNullOrEmpty(linkInfo.AdditionalSourceInformation),
                        "",
                        AdditionalFieldsSeparator & linkInfo.AdditionalSourceInformation)
        End Function

        Public Shared Sub FillLinkInfoFromString(info As LinkStoredInformation, idStringToParse As String)
            ' The "#-#" tail must be removed before splitting on "#_#". Otherwise the last
            ' positional field would still carry the sheet id and the additional information.
            Dim tuple = ExtractAditionalFields(idStringToParse)
            idStringToParse = tuple.Item1
            info.SheetId = tuple.Item2
            info.AdditionalSourceInformation = tuple.Item3
            Dim parseParams = idStringToParse.Split(New String() {InitialSeparator}, StringSplitOptions.None)
            Dim exportType As ExportTypes = CInt(parseParams(1))
            Dim sExportUid As String = parseParams(2)
            Dim sExportLastDate As String = parseParams(3)
            info.SourceWbPath = parseParams(4)
            info.UserName = parseParams(5)
            info.SourceName = parseParams(6)
            ' Positions 7 to 9 are optional. Shorter strings leave Uid2 empty and keep the
            ' existing NoResizeOnUpdate and HiddenRangeGuid values.
            Dim exportUid2 = If(parseParams.Count > 7, parseParams(7), String.Empty)
            info.Id = New ExportID(sExportLastDate, exportUid2, exportType, sExportUid, Nothing)
            If parseParams.Count > 8 Then
                info.NoResizeOnUpdate = Convert.ToBoolean(parseParams(8))
            End If
            If parseParams.Count > 9 Then
                info.HiddenRangeGuid = parseParams(9)
            End If
        End Sub

        ''' <summary>
        ''' Aditional fields where not in the original version introduced in LorviLin 3.7, so most of the links should not have them.
        ''' (see FillLinkInfoFromString)
        ''' </summary>
        Private Shared Function ExtractAditionalFields(idToParse As String) As (String, String, String)
            ' Only the last "#_#" segment can carry the tail. For example, "...#_#g#-#7#-#x" gives
            ' the last segment "g#-#7#-#x", which splits into "g", "7" and "x".
            Dim intro As String = idToParse.Split(New String() {InitialSeparator}, StringSplitOptions.None).Last()
            Dim parseParams = intro.Split(New String() {AdditionalFieldsSeparator}, StringSplitOptions.None)
            ' A single element means no "#-#" is present, so the input comes back unchanged with
            ' an empty sheet id and empty additional information.
            If parseParams.Count = 1 Then
                Return (idToParse, "", "")
            End If
            Dim originalLength = idToParse.Length
            Dim sheetId = parseParams(1)
            ' Trims the tail by length from the end. For "...#_#g#-#7#-#x", 1+3 characters are
            ' removed for "7" and another 1+3 for "x", leaving "...#_#g". An empty sheet id still
            ' removes the three separator characters.
            originalLength -= sheetId.Length + AdditionalFieldsSeparator.Length
            Dim additionalSourceInformation = If(parseParams.Count = 3, parseParams(2), "")
            If String.IsNullOrEmpty(additionalSourceInformation) Then
            Else
                originalLength -= additionalSourceInformation.Length + AdditionalFieldsSeparator.Length
            End If
            Dim data = idToParse.Substring(0, originalLength)
            Return (data, sheetId, additionalSourceInformation)
        End Function

    End Class
End Namespace
