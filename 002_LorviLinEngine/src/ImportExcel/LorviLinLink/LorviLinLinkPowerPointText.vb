' Represents an Excel link whose destination is a hyperlink inside PowerPoint text, holding the
' hyperlink and the source record parsed from it. The constructor is private, so instances come
' from TryToCastAsLink, which accepts a hyperlink only if it converts to a LorviLin hyperlink and
' its stored information string parses. Once built, the link can navigate to and select its text,
' refresh that text from a new Excel source, report slide number, file name and autosave state,
' and delete the hyperlink. Members reach PowerPoint by casting ExportedData to
' PptHyperlinkWrapper.
Imports System.Threading
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.CrossAppMarshaling
Imports LorviLin.Engine.CrossAppMarshaling.LorviLinAddinFinder
Imports LorviLin.Engine.ImportExcel.ExportedData
Imports LorviLin.Engine.ImportExcel.HideTextExports
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.Tools
Imports LorviLin.Stats.Tracking
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports System.Windows
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Common.Helpers

Namespace ImportExcel.LorviLinLink
Public Class LorviLinLinkPowerPointText
    Inherits LorviLinLinkBase

    ''' <summary>
    ''' Slide number text, computed on the first read of PageNumber and then reused.
    ''' </summary>
    Private _pageNumber As String = Nothing

    Private Sub New(h As ExportedPowerPointHyperlink)
        ExportedData = h
        DestinationApplication = ExportDestination.Powerpoint
    End Sub

    ''' <summary>
    ''' Returns Nothing when the hyperlink is not a LorviLin one or its stored record cannot be
    ''' parsed.
    ''' </summary>
    Public Shared Function TryToCastAsLink(
        h As PptHyperlinkWrapper) As LorviLinLinkPowerPointText
        Dim exportedH = ExportedPowerPointHyperlink.ConvertToLorvilinHyperlink(h)
        If exportedH Is Nothing Then Return Nothing

        Return TryCreateWordTextLink(exportedH)
    End Function

    ''' <summary>
    ''' Any exception while reading or parsing the stored string discards the link and yields
    ''' Nothing rather than a half-filled instance.
    ''' </summary>
    Private Shared Function TryCreateWordTextLink(h As ExportedPowerPointHyperlink) As LorviLinLinkPowerPointText
        Dim l As New LorviLinLinkPowerPointText(h)

        Try
            Dim importInfo = h.GetStoredInformationString()
            l.StoredSourceInformation = New LinkStoredInformation(importInfo)
        Catch
            Return Nothing
        End Try

        Return l
    End Function

    ''' <summary>
    ''' Returns False without selecting when the hyperlink is missing or has no display text; on any
    ''' exception it logs, invokes onError and returns False.
    ''' </summary>
    Public Overrides Function SelectLinkInPresentation(onError As Action) As Boolean
        Try
            Dim pptHyperlink As Hyperlink = CType(ExportedData, PptHyperlinkWrapper).Hyperlink
            If pptHyperlink Is Nothing OrElse String.IsNullOrEmpty(pptHyperlink.TextToDisplay) Then Return False
            GoToSlide(pptHyperlink)

            ' A hyperlink's parent is its ActionSetting, whose parent is the text range carrying
            ' it.
            Dim linkAction As ActionSetting = pptHyperlink.Parent
            Dim linkTextRange As TextRange = linkAction.Parent
            SelectShape(linkTextRange)
            ' Inside PowerPoint pending messages are pumped so the shape selection settles before
            ' the text is selected; elsewhere a fixed one-second wait stands in.
            If Engine.IsPowerPoint Then
                Engine.Instance.DoEvents(True)
            Else
                Thread.Sleep(1000)
            End If

            ' Narrows the selection to the first LorviLin link in the text, or keeps the whole
            ' range if none is found.
            Dim linkRange As TextRange = If(linkTextRange.GetSubTextRangeMatchingFirstLorviLinLink(), linkTextRange)
            linkRange.Select()
            Return True
        Catch ex As Exception
            Log.Error("Could not reach destination", ex)
            onError?.Invoke()
            Return False
        End Try
    End Function

    Private Shared Sub SelectShape(range As TextRange)
        Dim targetShape = DirectCast(DirectCast(range.Parent, TextFrame).Parent, Shape)
        targetShape.Select(MsoTriState.msoTrue)
    End Sub

    Private Sub GoToSlide(link As Hyperlink)
        Dim hyperlinkApplication = link.Application
        Dim activeWindow As DocumentWindow = hyperlinkApplication.ActiveWindow
        Dim slideView = activeWindow.View
        ' GotoSlide takes the slide index within the presentation, not the displayed slide number.
        slideView.GotoSlide(PageIndex)
    End Sub

    Public Overrides Sub UpdateDataFromObject(source As IImportSource)
        Using tracker As New TimeTracker()
            Dim xlApp As Microsoft.Office.Interop.Excel.Application = source.Wb.Application
            Dim pptHyperlink As Hyperlink = CType(ExportedData, PptHyperlinkWrapper).Hyperlink
            Dim pptApp As Microsoft.Office.Interop.PowerPoint.Application = pptHyperlink.Application
            ' Opens a fresh undo entry so the following text replacement is undone separately from
            ' earlier edits.
            pptApp.StartNewUndoEntry()

            Log.Info("GetExcelAddin")
            Dim finder As New AddinFinder()
            Dim excelAddin As IExcelMethods = finder.GetExcelAddinWrapper(xlApp)
            ' Copies the source and records the export through the Excel add-in, using the picture
            ' appearance stored with this link.
            excelAddin.ExposedCopySourceToClipBoardAndRecordExport(source, True, StoredSourceInformation.PictureAppearance)

            ' Gives the source the stored Uid2 before the text is replaced, so the new record
            ' keeps the old secondary id.
            source.SourceInfo.Uid2 = StoredSourceInformation.Id.Uid2

            Log.Info("calling ReplaceHyperlinkText")
            ' The source must be a CellSource, since its text is read through DirectCast.
            source.ReplaceHyperlinkText(ExportedData, DirectCast(source, CellSource).Text, StoredSourceInformation.PictureAppearance)

            Dim metadata As New UpdateMetadata(tracker.ElapsedTime, "Text")
            StatsTracker.TrackSingleAction(LorviLinActions.PPTItemUpdated, metadata)
        End Using
    End Sub

    Public Overrides ReadOnly Property PageNumber As String
        Get
            If _pageNumber Is Nothing Then
                Dim ppt As Presentation = GetPresentationWrapper.UnWrap
                ' Turns the slide index into the displayed number: with FirstSlideNumber 1 the
                ' third slide gives 1 + 3 - 1 = 3, with FirstSlideNumber 10 it gives 12. The
                ' result is cached, so later renumbering is not reflected.
                _pageNumber = ppt.PageSetup.FirstSlideNumber + PageIndex - 1
            End If
            Return _pageNumber
        End Get
    End Property
    Private _pageIndex As Integer
    ''' <summary>
    ''' Re-read from the hyperlink id on each access; the field only keeps the last value.
    ''' </summary>
    Private ReadOnly Property PageIndex As Integer
        Get
            With CType(ExportedData, PptHyperlinkWrapper)
                _pageIndex = .HypID.SlideIndex
            End With
            Return _pageIndex
        End Get
    End Property

    Private Function GetPresentationWrapper() As PresentationWrapper
        Return CType(ExportedData, PptHyperlinkWrapper).HypID.Presentation
    End Function

    Public Overrides ReadOnly Property FileName As String
        Get
            Return GetPresentationWrapper().FullName
        End Get
    End Property

    Public Overrides Property DestinationHasAutoSaveOn As Boolean
        Get
            Return GetPresentationWrapper.UnWrap.SafeGetAutoSave()
        End Get
        Set(value As Boolean)
            GetPresentationWrapper.UnWrap.SafeSetAutoSave(value)
        End Set
    End Property

    Public Overrides Sub DestroyLink()
        Dim pptHyperlink As Hyperlink = CType(ExportedData, PptHyperlinkWrapper).Hyperlink
        ' Does nothing when the wrapper no longer holds a hyperlink.
        pptHyperlink?.Delete()
    End Sub
End Class
End Namespace
