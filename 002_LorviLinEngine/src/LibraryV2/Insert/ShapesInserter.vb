' Restores a stored shape from the local cache into the host Office application and, in
' PowerPoint, positions and tags what was pasted. InsertShape and InsertIntoMaster both start by
' having the stored item fill its serialized bytes from the cached storage unit. They then hand
' those bytes to a serializer together with a paste callback that decides where the clipboard
' content lands. The Excel and Word paths end after the paste. The PowerPoint paths go on to move
' each pasted shape to the stored relative position and to tag it through the base class, the
' Excel link recorder and the Power BI tag service, in that order. Only the slide path records a
' usage statistic.
Imports System.Runtime.InteropServices.Marshal
Imports LorviLin.Common
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.Library.Access
Imports LorviLin.Engine.LibraryV2.Insert.Shapes
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.Shape
Imports LorviLin.Engine.PowerBi.Service
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.Serialization
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.SerializationWordSerialization
Imports LorviLin.Stats.Tracking
Imports pptShape = Microsoft.Office.Interop.PowerPoint.Shape

Namespace LibraryV2.Insert


''' ----------------------------------------------------------------------------------------------------------------
''' 	<summary>
'''     Insert a shape option in a Word, PowerPoint or Excel
''' 	</summary>
''' ----------------------------------------------------------------------------------------------------------------
Friend Class ShapesInserter
    Inherits ShapesInserterBase(Of IStoredShape)

    ''' <summary>
    ''' Action reported to StatsTracker each time a shape is inserted into PowerPoint slides; the
    ''' Excel, Word and master paths never use it.
    ''' </summary>
    Private ReadOnly _userInsertItemExtraStat As LorviLinActions

    ''' <summary>
    ''' Created once per inserter and used only to add Power BI link tags to pasted shapes.
    ''' </summary>
    Private ReadOnly _shapeTagService As IShapeTagService = New ShapeTagService()

    ''' ----------------------------------------------------------------------------------------------------------------
    ''' 	<summary>	Constructor. </summary>
    ''' 	<param name="cachedShape"> The cached shape. </param>
    ''' 	<param name="userInsertItemExtraStat"> The type of item extra stat </param>
    ''' ----------------------------------------------------------------------------------------------------------------
    Sub New(cachedShape As ICache(Of IStoredShape), userInsertItemExtraStat As LorviLinActions)
        ' The base class receives the cache; this class adds only the statistic action.
        MyBase.New(cachedShape)
        Me._userInsertItemExtraStat = userInsertItemExtraStat
    End Sub

    ''' ----------------------------------------------------------------------------------------------------------------
    ''' 	<summary>	Constructor. </summary>
    ''' 	<param name="cachedShapes"> The cached shapes. </param>
    ''' 	<param name="userInsertItemExtraStat"> The type of item extra stat </param>
    ''' ----------------------------------------------------------------------------------------------------------------
    Sub New(cachedShapes As IEnumerable(Of ICache(Of IStoredShape)), userInsertItemExtraStat As LorviLinActions)
        MyBase.New(cachedShapes)
        Me._userInsertItemExtraStat = userInsertItemExtraStat
    End Sub

    ''' ----------------------------------------------------------------------------------------------------------------
    ''' 	<summary> Pastes a shape</summary>
    ''' 	<param name="cachedShape"> The cached Shape. </param>
    ''' ----------------------------------------------------------------------------------------------------------------
    Protected Overrides Function InsertShape(cachedShape As ICache(Of IStoredShape)) As List(Of pptShape)

        ' Serialized shape bytes are loaded once here and shared by whichever host branch runs.
        Dim shapeBytes = cachedShape.StoredItem.FillShapeData(cachedShape.CachedStorageUnit)

        ' Hosts are checked in the order PowerPoint, Excel, Word; only the PowerPoint branch
        ' returns the pasted shapes, the others return Nothing, so callers must allow a null list.
        If Engine.IsPowerPoint Then
            Return InsertInPowerPoint(cachedShape, shapeBytes)
        ElseIf Engine.IsExcel Then
            InsertInExcel(cachedShape, shapeBytes)

            Return Nothing
        ElseIf Engine.IsWord Then
            WordShapeInserter.InsertInWord(cachedShape, shapeBytes)
            Return Nothing
        End If

        ' Any other host reaches this before anything has been pasted.
        Throw New NotSupportedException()
    End Function

    ''' ----------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Insert image in a excel sheet
    ''' </summary>
    ''' <param name="cachedShape">Item to import</param>
    ''' <param name="shapeData">Shape serialize data</param>
    ''' ----------------------------------------------------------------------------------------------------------------
    Private Shared Sub InsertInExcel(cachedShape As ICache(Of IStoredShape), shapeData As Byte())
        ExcelShapeSerializer.DeserializeAndPaste(shapeData, cachedShape.StoredItem.Type)
    End Sub

    ''' ----------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Pastes a shape in Powerpoint
    ''' </summary>
    ''' <param name="cachedShape"></param>
    ''' <param name="shapeData">Shape serialize data</param>
    ''' <returns>Insert shapes</returns>
    ''' ----------------------------------------------------------------------------------------------------------------
    Private Function InsertInPowerPoint(cachedShape As ICache(Of IStoredShape), shapeData As Byte()) As List(Of pptShape)
        Dim majorVersion = Tools.OfficeVersionHelper.GetMajorVersionNumber()
        ' Office 2010 and earlier set this flag, yet it reaches PasteInSlides only for tables, so
        ' a picture or chart on Office 2010 still uses the normal paste.
        Dim forceSuperPasteShape As Boolean = majorVersion <= Common.Enums.OfficeVersions.v2010
        Dim isTargetAppropriateForTables = cachedShape.StoredItem.Type = ShapeSerializer.SupportedTypes.Table

        ' The selection is dropped before deserialization triggers the paste; for non-table items
        ' the current selection is left as it is.
        If isTargetAppropriateForTables Then ClearSelection()

        ' The serializer rebuilds the shape from the bytes and runs the lambda to paste it; the
        ' list returned here is what gets moved, tagged and returned.
        Dim insertedShapes = ShapeSerializer.DeserializeAndPaste(
                shapeData, cachedShape.StoredItem.Type,
                Function() PasteInSlides(forceSuperPasteShape AndAlso isTargetAppropriateForTables))

        ' Moving comes before tagging, and the statistic is recorded only once both have finished
        ' without throwing.
        MoveShapesInPowerPoint(insertedShapes, cachedShape.StoredItem.PositionRelativeToSlide)
        TagShapes(cachedShape, insertedShapes)

        StatsTracker.TrackSingleAction(_userInsertItemExtraStat)

        Return insertedShapes
    End Function

    ''' <summary>
    ''' Clear the selection of the active window.
    ''' Can be useful to avoid table insertion inside a table.
    ''' </summary>
    Private Shared Sub ClearSelection()
        Dim app As Microsoft.Office.Interop.PowerPoint.Application = Engine.PowerPoint.Application
        Dim window As Microsoft.Office.Interop.PowerPoint.DocumentWindow = app.ActiveWindow
        Dim selection As Microsoft.Office.Interop.PowerPoint.Selection = window.Selection

        ' Unselect drops whatever shapes, text or table cells are selected in the active window.
        selection.Unselect()
    End Sub

    ''' ----------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' When inserting shapes tag them for future references
    ''' </summary>
    ''' <param name="cachedShape">Item considered</param>
    ''' <param name="shapes">Inserted shapes</param>
    ''' ----------------------------------------------------------------------------------------------------------------
    Protected Overrides Sub TagShapes(cachedShape As ICache(Of IStoredShape), shapes As List(Of pptShape))
        ' Base tags go on first, then the optional Excel link and Power BI tags; each extra step
        ' is skipped when its stored string is null or empty.
        MyBase.TagShapes(cachedShape, shapes)
        TagShapesWithExcelImportInfo(cachedShape, shapes)
        TagShapesWithPowerBiMetadata(cachedShape, shapes)
    End Sub

    ''' <summary>
    ''' Each pasted shape gets its own LinkStoredInformation built from the same stored string,
    ''' which records the Excel import source on that shape.
    ''' </summary>
    Private Shared Sub TagShapesWithExcelImportInfo(cachedShape As ICache(Of IStoredShape), shapes As List(Of pptShape))
        For Each shape In shapes
            Dim excelImportInfo = cachedShape.StoredItem.ExcelImportInfo
            If String.IsNullOrEmpty(excelImportInfo) Then Continue For

            Dim linkStoredInformation As New LinkStoredInformation(excelImportInfo)
            linkStoredInformation.RecordImportSource(shape)
        Next
    End Sub

    ''' <summary>
    ''' Same pattern as the Excel tagging, but instance-level because it uses this inserter's tag
    ''' service.
    ''' </summary>
    Private Sub TagShapesWithPowerBiMetadata(cachedShape As ICache(Of IStoredShape), shapes As List(Of pptShape))
        For Each shape In shapes
            Dim storedPowerBiMetadata As String = cachedShape.StoredItem.PowerBiMetadata
            If String.IsNullOrEmpty(storedPowerBiMetadata) Then Continue For

            Me._shapeTagService.AddPowerBiLinkTag(shape, storedPowerBiMetadata)
        Next
    End Sub

    ''' ----------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Pastes a shape in Master
    ''' </summary>
    ''' <param name="cachedShape">Item to import</param>
    ''' ----------------------------------------------------------------------------------------------------------------
    Protected Overrides Sub InsertIntoMaster(cachedShape As ICache(Of IStoredShape))
        ' Unlike slide insertion, the master path does not clear the selection or force the
        ' special table paste, and it records no statistic.
        Dim insertedShapes = LoadShapeAndWrapPasteOperation(
                cachedShape, Function() PasteToMaster(cachedShape))

        MoveShapesInPowerPoint(insertedShapes, cachedShape.StoredItem.PositionRelativeToSlide)
        TagShapes(cachedShape, insertedShapes)
    End Sub

    Private Shared Sub MoveShapesInPowerPoint(insertedShapes As List(Of pptShape),
                                              positionRelativeToSlide As (Single, Single)?)
        For Each insertedShape In insertedShapes
            MoveShapeInPowerPoint(insertedShape, positionRelativeToSlide)
        Next
    End Sub

    Private Shared Sub MoveShapeInPowerPoint(insertedShape As pptShape,
                                             positionRelativeToSlide As (Single, Single)?)
        ' With no stored position, the shapes stay wherever the paste put them.
        If positionRelativeToSlide Is Nothing Then Return

        With Engine.PowerPoint.Application
            With .ActivePresentation
                With .PageSetup
                    ' Stored coordinates are fractions of the slide size and mark the shape's
                    ' centre: on a 960-point-wide slide, X = 0.5 with a 200-point-wide shape gives
                    ' Left = 0.5 × 960 − 100 = 380, which centres it horizontally.
                    insertedShape.Left = positionRelativeToSlide.Value.Item1 * .SlideWidth - insertedShape.Width / 2
                    insertedShape.Top = positionRelativeToSlide.Value.Item2 * .SlideHeight - insertedShape.Height / 2
                End With
            End With
        End With
    End Sub

    ''' <summary>
    ''' Generic so the caller chooses what the paste callback returns; the bytes are loaded the same
    ''' way as in InsertShape.
    ''' </summary>
    Protected Overrides Function LoadShapeAndWrapPasteOperation(Of T)(cachedShape As ICache(Of IStoredShape), pasteFunction As Func(Of T)) As T
        Dim shapeBytes = cachedShape.StoredItem.FillShapeData(cachedShape.CachedStorageUnit)
        Return ShapeSerializer.DeserializeAndPaste(shapeBytes, cachedShape.StoredItem.Type, pasteFunction)
    End Function

End Class
End Namespace
