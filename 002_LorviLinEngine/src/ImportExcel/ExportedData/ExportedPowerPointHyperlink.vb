Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.ExcelExport.LorviLinLink
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.Extensions

Namespace ImportExcel.ExportedData
''' <summary>
''' Exported text in a slide is a hyperlink to the next slide whose ScreenTip is
''' StorageHyperlinkMarker followed by the export ID.
''' </summary>
Public Class ExportedPowerPointHyperlink
    Inherits PptHyperlinkWrapper
    Implements IExportedData

    ''' <summary>
    ''' IsLorviLinHyperlink and GetStoredInformationString rely on this prefix, so changing it stops
    ''' existing presentations from being recognised.
    ''' </summary>
    Public Const StorageHyperlinkMarker As String = "LORVILIN#"
    Public Const SubAddressNextSlide As String = "-1,-1,NEXT"

    Public ReadOnly Property ID As String Implements IExportedData.ID
        Get
            Return HypID.ID
        End Get
    End Property

    Private Sub New(h As PptHyperlinkWrapper)
        MyBase.New(h.Hyperlink, h.HypID)
        'recognition in sent presentation is done through hyperlink screentip, that also contains the ID of the current export process
    End Sub

    Public Sub Release() Implements IExportedData.Release
    End Sub

    Public Shared Function ConvertToLorvilinHyperlink(h As PptHyperlinkWrapper) As ExportedPowerPointHyperlink
        If Not IsLorviLinHyperlink(h) Then Return Nothing

        Return New ExportedPowerPointHyperlink(h)
    End Function

    Public Shared Function TryCreateLorviLinHyperlink(rng As TextRange, initialText As String, exportID As String, hypID As PptHyperlinkWrapper.HyperlinkID) As ExportedPowerPointHyperlink
        Dim newHyperlink As PptHyperlinkWrapper = TryCreateHyperlink(rng, initialText, exportID, hypID)
        If newHyperlink Is Nothing Then Return Nothing
        Return New ExportedPowerPointHyperlink(newHyperlink)
    End Function

    Private Shared Function TryCreateHyperlink(destinationRange As TextRange, text As String, exportID As String, hyperlinkID As PptHyperlinkWrapper.HyperlinkID) As PptHyperlinkWrapper
        RemoveAdditionalHyperlinks(destinationRange, hyperlinkID)
        If String.IsNullOrEmpty(text) Then text = Common.Language.Messages.Instance.ExcelWordPptLink.EmptyTextExportString
        ' Only text longer than one character is trimmed, so a single " " is kept rather than
        ' becoming empty.
        If text.Length > 1 Then text = text.Trim(" "c)
        If (text = vbCr) Then Return Nothing ' first line of the text is empty -> no need to set and erase it, it could crash PowerPoint (link to NEXT anyway)
        destinationRange.Text = text
        Dim t = destinationRange.Text
        ' Drops a trailing paragraph mark so the hyperlink covers only the value, e.g. "12.5" plus
        ' vbCr (length 5) becomes the 4 characters "12.5".
        If destinationRange.Length > 1 AndAlso t(destinationRange.Length - 1) = vbCr Then destinationRange = destinationRange.Characters(0, destinationRange.Length - 1)
        TrySetCaretToEndOfHyperlink(destinationRange)
        ' Otherwise, exporting with the selection on an existing hyperlink may fail

        Dim hyp As Hyperlink = CreateHyperlink(destinationRange, exportID)
        Return New PptHyperlinkWrapper(hyp, hyperlinkID)
    End Function

    Private Shared Sub TrySetCaretToEndOfHyperlink(destinationRange As TextRange)
        Try
            ' Empty range just after the link text; any failure here is ignored.
            Dim textAfterTheLink As TextRange = destinationRange.Characters(destinationRange.Length + 1, 0)
            textAfterTheLink.Select()
        Catch
            'best effort
        End Try
    End Sub

    Private Shared Function CreateHyperlink(destinationRange As TextRange, exportID As String) As Hyperlink
        Dim h As Hyperlink = destinationRange.Hyperlink()
        ' Empty Address with the NEXT subaddress makes the link jump to the next slide; the
        ' ScreenTip carries the marker and export ID.
        h.Address = ""
        h.SubAddress = SubAddressNextSlide
        h.ScreenTip = StorageHyperlinkMarker & exportID
        Return h
    End Function

    Private Shared Sub RemoveAdditionalHyperlinks(destinationRange As TextRange, hyperlinkID As PptHyperlinkWrapper.HyperlinkID)
        'There may be different hyperlinks in one single textRange. This method removes all hyperlinks except the one corresponding to the exported data.

        For Each h In CompleteHyperlinkExtractor.GetCompleteHyperlinksInRange(destinationRange, hyperlinkID.Presentation) ' if this range is also in a link, links must be deleted (an exported data can't be a link)
            Dim hyp As Hyperlink = h.Hyperlink
            Dim a = hyp.Parent

            Dim act As ActionSetting = TryCast(a, ActionSetting)
            ' Hyperlinks not attached to a TextRange through an ActionSetting are left untouched.
            If act Is Nothing Then Continue For
            Dim b = act.Parent
            Dim rng As TextRange = TryCast(b, TextRange)
            If rng Is Nothing Then Continue For
            If rng.Start = destinationRange.Start AndAlso rng.Length = destinationRange.Length Then
                'This way two connected exported Data only leave the link they share instead of cutting it in two
                Continue For
            End If
            rng.Text = "" ' Otherwise the link would have stolen the text (= values that changed) on its borders
        Next
    End Sub

    Public Shared Function SelectionMayContainLorviLinHyperlinks(selection As Selection) As Boolean
        'Selection.Type wouldn't work with a cell selection
        Return Not (selection.Type = PpSelectionType.ppSelectionSlides)
    End Function

    Public Shared Function IsLorviLinHyperlink(hyperlinkWrapper As PptHyperlinkWrapper) As Boolean
        Dim h As Hyperlink = hyperlinkWrapper.Hyperlink
        Return IsLorviLinHyperlink(h)
    End Function

    Public Shared Function IsLorviLinHyperlink(hyperlink As Hyperlink) As Boolean
        'We don't check the subaddress because it may change modifying the hyperlink
        Dim screenTip As String = hyperlink.ScreenTip

        ' A missing ScreenTip counts as not marked.
        Return (screenTip IsNot Nothing AndAlso screenTip.StartsWith(StorageHyperlinkMarker))
    End Function

    Public Function ToLorviLinLink() As ILorviLinLink Implements IExportedData.ToLorviLinLink
        Return LorviLinLinkPowerPointText.TryToCastAsLink(Me)
    End Function


    ''' <summary>
    ''' Re-points the link only; the displayed text is unchanged.
    ''' </summary>
    Public Sub RecordNewSource(newExportId As String)
        With Hyperlink
            .SubAddress = SubAddressNextSlide
            .ScreenTip = StorageHyperlinkMarker & newExportId
        End With
    End Sub


    Public Sub WriteText(text As String, exportId As String)
        Dim a As ActionSetting = Hyperlink.Parent
        Dim b = a.Parent

        If TypeOf b Is TextRange Then
            Dim rng As TextRange = b
            TryCreateHyperlink(rng, text, exportId, HypID)
        Else
            Log.Error("Export: Couldn't write ppt text: " & text & "and id: " & exportId & " because hyperlink's parent isn't a TextRange.")
        End If
    End Sub

    Friend Function GetStoredInformationString() As String
        Dim resultString As String
        Try
            ' No prefix check: the first StorageHyperlinkMarker.Length characters are dropped
            ' whatever they are; a null or shorter ScreenTip gives "".
            resultString = Hyperlink.ScreenTip.Substring(StorageHyperlinkMarker.Length)
        Catch
            resultString = ""
        End Try
        Return resultString
    End Function

    Friend Shared Function GetStoredInformationString(hyp As Hyperlink) As String
        Dim resultString As String
        Try
            resultString = hyp.ScreenTip.Substring(StorageHyperlinkMarker.Length)
        Catch
            resultString = ""
        End Try
        Return resultString
    End Function
End Class
End Namespace
