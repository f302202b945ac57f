' Captures, stores and restores where content imported from Excel came from: export id, workbook
' path, sheet id, source name, user, picture appearance, hidden range and resize flag. An instance
' is filled from an IImportSource at import time, from a serialized string, or from the tags of a
' PowerPoint shape. RecordImportSource writes it onto the destination: as named tags on PowerPoint
' shapes, or as the serialized string on Word shapes' alternative text, PowerPoint hyperlinks and
' Word fields. The tag names written here must match those the shape constructor reads for a round
' trip to work.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.ImportExcel.ExportedData
Imports LorviLin.Engine.ImportExcel.Helpers
Imports LorviLin.Engine.ImportExcel.Source
Imports XlPictureAppearance = Microsoft.Office.Interop.Excel.XlPictureAppearance
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.ExcelExport.ExportedData
Imports LorviLin.Engine.ExcelExport
Imports LorviLin.Engine.PowerpointToolbox.TagKeys
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace ImportExcel.LorviLinLink
Public Class LinkStoredInformation
    Public Const ImportMarkerForWordShapes As String = "#LorviLinImport"
    Public Property Id As ExportID
    Public Property SourceWbPath As String
    Public Property SheetId As String
    Public Property SourceName As String
    Public Property UserName As String
    Public Property AdditionalSourceInformation As String

    Public ReadOnly Property SourceWbFriendlyName As String
        Get
            Return FileSystemProxy.BuildFriendlyPath(AdditionalSourceInformation, SourceWbPath)
        End Get
    End Property

    ''' <summary>
    ''' Read from the account settings as each instance is constructed, so a later settings change
    ''' affects only instances created afterwards.
    ''' </summary>
    Private ReadOnly _defaultPictureAppearance As XlPictureAppearance = EffectiveSettings.Instance.GetExportPictureAppearance()
    Private ReadOnly _pictureApperanceOnShape As XlPictureAppearance
    ''' <summary>
    ''' A stored appearance wins only when nonzero; the source-only constructor leaves the field at
    ''' zero, so such instances use the settings default.
    ''' </summary>
    Public ReadOnly Property PictureAppearance As XlPictureAppearance
        Get
            If _pictureApperanceOnShape Then Return _pictureApperanceOnShape
            Return _defaultPictureAppearance
        End Get
    End Property
    Public Property HiddenRangeGuid As String
    Public Property NoResizeOnUpdate As Boolean

    Public Sub New(source As IImportSource, pictureAppearance As XlPictureAppearance)
        InitializeFieldsFrom(source)
        _pictureApperanceOnShape = pictureAppearance
    End Sub

    Public Sub New(source As IImportSource)
        InitializeFieldsFrom(source)
    End Sub

    ''' <summary>
    ''' Shared by both source constructors; stamps the current Windows user name alongside the
    ''' source's details.
    ''' </summary>
    Private Sub InitializeFieldsFrom(source As IImportSource)
        Id = source.SourceInfo
        SourceWbPath = source.Wb.FullName
        SheetId = source.SheetId
        SourceName = source.Name
        UserName = Environment.UserName
        AdditionalSourceInformation = FileSystemProxy.GetAdditionalInfoToReopenIfNeeded(source.Wb)
        HiddenRangeGuid = source.SourceInfo.HiddenRangeGuid
        NoResizeOnUpdate = source.SourceInfo.NoResizeOnUpdate
    End Sub

    ''' <summary>
    ''' An ExportedShape gets PowerPoint tags; anything else must be an IExportedWordShape, or
    ''' DirectCast throws InvalidCastException.
    ''' </summary>
    Friend Sub RecordImportSource(sh As IExportedShape)
        Dim s As ExportedShape = TryCast(sh, ExportedShape)
        If s Is Nothing Then
            RecordImportSource(DirectCast(sh, IExportedWordShape))
        Else
            RecordImportSource(s.Shape)
        End If
    End Sub
    Friend Sub RecordImportSource(pptShape As Shape)
        With pptShape.Tags
            .Add("Last Update Date", Id.StrLastExportDate)
            .Add("IMPORTID", Id.Uid)
            .Add("WbLast", SourceWbPath)
            .Add("User Name", UserName)
            .Add("IMPORTID2", Id.Uid2)
            ' Stored as integer text, which the shape constructor turns back into ExportTypes with
            ' CType.
            .Add("Type", Convert.ToString(CInt(Id.ExportType)))
            .Add("SourceName", SourceName)
            .Add("SheetId", SheetId)
            ' Stored as the enum name, which Enum.TryParse in the shape constructor accepts.
            .Add("PICTUREAPPEARANCE", PictureAppearance.ToString())
            ' Written only when non-empty; the shape constructor treats it as optional.
            If Not String.IsNullOrEmpty(AdditionalSourceInformation) Then
                .Add("ADDITIONALINFO", AdditionalSourceInformation)
            End If
            ' Read back by comparing the stored text with True.ToString().
            .Add("NoResizeOnUpdate", NoResizeOnUpdate.ToString())
            .Add("HIDDENRANGE", HiddenRangeGuid)
        End With
    End Sub
    Private Sub RecordImportSource(sh As IExportedWordShape)
        ' The marker prefix identifies Word shapes carrying import information; the rest is the
        ' serialized form the string constructor parses.
        sh.AlternativeText = ImportMarkerForWordShapes & LinkInformationStringConverter.ImportInfoToString(Me)
    End Sub
    Friend Sub RecordImportSource(hw As ExportedPowerPointHyperlink)
        hw.RecordNewSource(LinkInformationStringConverter.ImportInfoToString(Me))
    End Sub
    Friend Sub RecordImportSource(fw As ExportedWordField)
        fw.RecordNewSource(LinkInformationStringConverter.ImportInfoToString(Me))
    End Sub

    Public Shared Sub RemoveAllLinkInformation(slide As Slide)
        Dim importedShapes As List(Of Shape) = GetShapesThatComeFromExcel(slide)
        importedShapes.ForEach(AddressOf RemoveAllLinkInformation)
    End Sub
    Public Shared Sub RemoveAllLinkInformation(shape As Shape)
        ShapesTags.ExcelImport.RemoveAllExportTags(shape)
    End Sub

    Private Shared Function GetShapesThatComeFromExcel(pptSlide As Slide) As List(Of Shape)
        Return ToolsPpt.GetShapeListFromTag(pptSlide.ShapeList(), "IMPORTID", Nothing)
    End Function
    ''' <summary>
    ''' Substring match on tag names, so both IMPORTID and IMPORTID2 qualify; PowerPoint tag
    ''' collections are indexed from 1.
    ''' </summary>
    Public Shared Function IsLorviLinLink(shape As Shape) As Boolean
        With shape.Tags
            For index = 1 To .Count()
                Dim tagName As String = .Name(index)
                If tagName.Contains("IMPORTID") Then
                    Return True
                End If
            Next
        End With
        Return False
    End Function

    ''' <summary>
    ''' Inverse of LinkInformationStringConverter.ImportInfoToString.
    ''' </summary>
    Public Sub New(serializedString As String)
        LinkInformationStringConverter.FillLinkInfoFromString(Me, serializedString)
    End Sub

    ''' <summary>
    ''' The id, type, date, workbook path and user name are read outside any Try, so a failure there
    ''' reaches the caller; the other tags leave their members at the default when reading fails.
    ''' </summary>
    Public Sub New(shape As Shape)
        With shape.Tags
            Dim importId = .Item("IMPORTID")
            Dim importId2 = ""
            Try
                importId2 = .Item("IMPORTID2")
            Catch
                ' ignored
            End Try
            Dim ExportType = CType(.Item("Type"), ExportTypes)
            Dim lastUpdateStr = .Item("Last Update Date")
            Id = New ExportID(importId, importId2, ExportType, lastUpdateStr, Nothing)
            Try
                SheetId = .Item("SheetId")
            Catch
            End Try
            SourceWbPath = .Item("WbLast")
            UserName = .Item("User Name")
            Try
                SourceName = .Item("SourceName")
            Catch
            End Try
            Try
                AdditionalSourceInformation = .Item("ADDITIONALINFO")
            Catch
            End Try
            Try
                Dim sPictureAppearance = .Item("PICTUREAPPEARANCE")
                ' On a failed parse TryParse sets the field to zero, so PictureAppearance falls
                ' back to the settings default.
                [Enum].TryParse(Of XlPictureAppearance)(sPictureAppearance, _pictureApperanceOnShape)
            Catch
            End Try
            Try
                HiddenRangeGuid = .Item("HIDDENRANGE")
            Catch ex As Exception
            End Try
            Try
                NoResizeOnUpdate = .Item("NoResizeOnUpdate") = True.ToString()
            Catch e As Exception
                ' ignored
            End Try
        End With
    End Sub

End Class
End Namespace
