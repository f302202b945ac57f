' Represents a link whose destination is a Word free or inline shape. TryToCastAsLink turns a
' wrapped shape into a link only when the shape is not a deleted revision, its alternative text
' has the import prefix, and that text parses into LinkStoredInformation; in every other case it
' returns Nothing. An update runs inside a custom undo record. It selects the old shape and copies
' the source from Excel. It pastes at the selection, saves the old free shape's position and
' stacking order, deletes the old shape, and restores alternative text, width, position and
' z-order on the new one. Finally ExportedData is swapped to the new shape. Page number, file
' name, lock state and auto-save are all read through the shape's containing range.
Option Explicit On

Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.CrossAppMarshaling
Imports LorviLin.Engine.ExcelExport.ExportedData
Imports LorviLin.Engine.ImportExcel.ExportedData
Imports LorviLin.Engine.PowerPoint.ContextualMenu
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Extensions.Word
Imports LorviLin.Stats.Tracking

Namespace ImportExcel.LorviLinLink
    ''' <summary>
    ''' Link whose destination is a Word free or inline shape, recognised by the "#LorviLinImport"
    ''' prefix of its alternative text.
    ''' </summary>
    Public Class LorviLinLinkWordShape
        Inherits LorviLinLinkBaseShape

#Region "Ctor & factory"

        Private Sub New(shape As IExportedWordShape)
            ExportedData = shape
            DestinationApplication = ExportDestination.Word
            ' The destination file name comes from the application's active document, not from the
            ' document that contains the shape.
            ExportLastDestination = New WordExportLastDestination(shape.Application.ActiveDocument.FullName)
        End Sub

        ''' <summary>
        ''' Return a cast of this shape as LorviLinLink if it is an import
        ''' </summary>
        Public Shared Function TryToCastAsLink(shape As IExportedWordShape) As LorviLinLinkBaseShape
            Dim oRng As MsWord.Range = shape.ContainingRange

            ' Shapes inside a deleted tracked revision are never turned into links.
            If LorviLinLinkBase.IsPartOfRevisionsAndHasBeenDeleted(oRng) Then Return Nothing
            If Not IsImportShape(shape) Then Return Nothing

            Return TryCreateWordShapeLink(shape)
        End Function

        Private Shared Function TryCreateWordShapeLink(shape As IExportedWordShape) As LorviLinLinkBaseShape
            Dim link = New LorviLinLinkWordShape(shape)

            Try
                ' Any exception while parsing the alternative text makes this return Nothing, so a
                ' malformed tag yields no link rather than an error.
                link.StoredSourceInformation = New LinkStoredInformation(shape.AlternativeText)
            Catch
                Return Nothing
            End Try

            Return link
        End Function

        Friend Shared Function IsImportShape(sh As IExportedWordShape) As Boolean
            ' The prefix test is case-sensitive. A shape with no alternative text is rejected
            ' before StartsWith is called.
            Return sh.AlternativeText IsNot Nothing _
                   AndAlso sh.AlternativeText.StartsWith("#LorviLinImport")
        End Function

#End Region

#Region "Methods"

        Public Overrides Sub UpdateDataFromObject(source As ImportExcel.Source.IImportSource)
            ' The update is counted before any work starts, so it is tracked even if a later step
            ' throws.
            StatsTracker.TrackSingleAction(LorviLinActions.WRDItemUpdated)

            Dim oExcelApp As MsExcel.Application = source.Wb.Application
            Dim oWord As IExportedWordShape = CType(ExportedData, IExportedWordShape)
            Dim oWordApp = oWord.Application

            'Prepare undo record
            ToolsWord.TryToStartCustomRecord(oWordApp, Messages.Instance.Word.UndoRecord.Update)

            'Rq: le curseur est deja positionne sur la shape a updater
            oWord.Select()

            ' By this point the old shape is selected. The paste below goes to oWordApp.Selection,
            ' so the new shape lands where the old one is.
            Log.Info("GetExcelAddin")

            Dim addinFinder As LorviLinAddinFinder.IAddinFinder = NinjectHelpers.NinjectKernel.Get(Of LorviLinAddinFinder.IAddinFinder)()
            Dim excelAddin As IExcelMethods = addinFinder.GetExcelAddinWrapper(oExcelApp)

            excelAddin.ExposedCopySourceToClipBoardAndRecordExport(source, False, StoredSourceInformation.PictureAppearance)

            ' The stored Uid2 replaces the source's Uid2 after the copy has been recorded, as in
            ' the PowerPoint path.
            source.SourceInfo.Uid2 = StoredSourceInformation.Id.Uid2

            Dim oShapeNew As IExportedWordShape

            ' The old width is saved before the paste and the delete, and is applied later only
            ' when resizing is allowed.
            Dim fWidth As Single = oWord.Width

            Log.Info("PasteInWordAndResize")

            Dim ratio As Double = excelAddin.ExposedGetExportResizeRatio(source.Application)
            ' The target width is the source width scaled by the add-in's ratio. For example, a
            ' ratio of 0.5 on a 600-point-wide source gives 300.
            Dim newWidth As Single = CType(ratio * source.Width, Single)
            oShapeNew = source.PasteInWordAndResize(oWordApp.Selection, newWidth, StoredSourceInformation.PictureAppearance, oWord)

            Log.Info("delete old shape and transfer properties")
            Dim fLeft As Single
            Dim fTop As Single
            Dim iZOrderPosition As Integer
            Dim bWasLeftRelative = False
            Dim bWasTopRelative = False
            ' Only free shapes have their position and z-order saved. Inline shapes skip this
            ' block and the restore block below.
            If TypeOf oWord Is ExportedWordFreeShape Then
                With CType(oWord, ExportedWordFreeShape)
                    ' A relative position is used when one is set, and the matching flag records
                    ' it. If reading the relative value throws, the absolute Left is used instead.
                    Try
                        If .Shape.LeftRelative = MsWord.WdShapePositionRelative.wdShapePositionRelativeNone Then
                            fLeft = .Shape.Left
                        Else
                            fLeft = .Shape.LeftRelative
                            bWasLeftRelative = True
                        End If
                    Catch
                        fLeft = .Shape.Left
                    End Try
                    Try
                        If .Shape.TopRelative = MsWord.WdShapePositionRelative.wdShapePositionRelativeNone Then
                            fTop = .Shape.Top
                        Else
                            fTop = .Shape.TopRelative
                            bWasTopRelative = True
                        End If
                    Catch
                        fTop = .Shape.Top
                    End Try
                    iZOrderPosition = .Shape.ZOrderPosition
                End With
            End If
            ' The new shape's alternative text is read before the old shape is deleted, and
            ' written back after the new shape is selected.
            Dim alternativeText = oShapeNew.AlternativeText
            oWord.Delete()

            oShapeNew.Select()

            oShapeNew.AlternativeText = alternativeText

            If Not StoredSourceInformation.NoResizeOnUpdate Then
                oShapeNew.Width = fWidth
            End If
            ' The test is on the old shape's type, but the cast is applied to the new shape. The
            ' CType throws if the paste returned an inline shape for an old free shape.
            If TypeOf oWord Is ExportedWordFreeShape Then
                With CType(oShapeNew, ExportedWordFreeShape)
                    If bWasTopRelative Then
                        .Shape.TopRelative = fTop
                    Else
                        .Shape.Top = fTop
                    End If
                    If bWasLeftRelative Then
                        .Shape.LeftRelative = fLeft
                    Else
                        .Shape.Left = fLeft
                    End If
                    Dim znew As Integer = .Shape.ZOrderPosition
                    ' The shape is sent backward one step at a time until it reaches the old
                    ' position. The loop also stops when a step no longer changes the position, so
                    ' it cannot spin forever. For example, new position 5 and old position 2 moves
                    ' it through 4 and 3 to 2.
                    While znew > iZOrderPosition
                        .Shape.ZOrder(Microsoft.Office.Core.MsoZOrderCmd.msoSendBackward)
                        If znew = .Shape.ZOrderPosition Then
                            Exit While
                        End If
                        znew = .Shape.ZOrderPosition
                    End While
                End With
            End If

            'Undo record - end
            Log.Info("calling TryToEndCustomRecord")
            ' This closes the undo record opened at the start, so the whole update can be undone
            ' as one action.
            ToolsWord.TryToEndCustomRecord(oWordApp, True, Messages.Instance.Word.UndoRecord.Update)

            ' ExportedData is replaced only after the old shape is deleted. Members that read it
            ' afterwards address the new shape.
            ExportedData = oShapeNew
        End Sub

        Public Overrides ReadOnly Property PageNumber As String
            Get
                Dim exportedShape As IExportedWordShape = CType(ExportedData, IExportedWordShape)
                Dim oRng As MsWord.Range = exportedShape.ContainingRange
                ' Word's adjusted page number for the range's active end, returned as text.
                Return CStr(oRng.Information(MsWord.WdInformation.wdActiveEndAdjustedPageNumber))
            End Get
        End Property


        Public Overrides ReadOnly Property FileName As String
            Get
                Return GetDocument.FullName
            End Get
        End Property

        Private Function GetDocument() As MsWord.Document
            Dim exportedShape As IExportedWordShape = CType(ExportedData, IExportedWordShape)
            Dim oRng As MsWord.Range = exportedShape.ContainingRange
            ' The cast throws if the range's parent is not a Document.
            Return CType(oRng.Parent, MsWord.Document)
        End Function

        Public Overrides Property DestinationHasAutoSaveOn As Boolean
            Get
                Return GetDocument.SafeGetAutoSave()
            End Get
            Set(value As Boolean)
                GetDocument.SafeSetAutoSave(value)
            End Set
        End Property

        Public Overrides Function IsDestAppReady(showMsgBoxIfAuthorLockedInWord As Boolean) As Boolean
            Dim exportedShape As IExportedWordShape = CType(ExportedData, IExportedWordShape)
            ' Returns True when neither the document nor the shape's range is locked by other
            ' authors. The flag controls whether a message box is shown.
            Return Not WordExporter.IsRangeOrShapeLockedByAuthors(exportedShape.ContainingRange.Document, exportedShape.ContainingRange, _
                                                                  Nothing, showMsgBoxIfAuthorLockedInWord)
        End Function

        Public Overrides Sub DestroyLink()
            Dim exportedShape As IExportedWordShape = CType(ExportedData, IExportedWordShape)
            If exportedShape IsNot Nothing Then
                ' Clearing the alternative text removes the import prefix, so IsImportShape no
                ' longer matches this shape.
                exportedShape.AlternativeText = ""
            End If
        End Sub

#End Region

    End Class
End Namespace
