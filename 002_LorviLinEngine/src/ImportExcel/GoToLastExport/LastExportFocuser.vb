' Brings the user to where an export last landed, in an open PowerPoint presentation or Word
' document found by its full name. The public methods activate the file, then look for the newest
' link whose stored source uid matches and ask it to select itself. Failures are logged or
' reported through user dialogs rather than raised. For PowerPoint the slide id recorded at export
' is tried first, and the whole presentation is scanned only when that slide has no matching link.
Imports LorviLin.Common
Imports LorviLin.Engine.ImportExcel.Exporter
Imports LorviLin.Engine.Tools.Extensions
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports Word = Microsoft.Office.Interop.Word

Namespace ImportExcel.GoToLastExport
    Public Class LastExportFocuser

        ''' <summary>
        ''' Activates the presentation's first window and stops if WarnUnless reports that the
        ''' window is not in a normal or slide view. Exceptions are logged. The outer Finally
        ''' releases the COM reference even after that early Return or an error.
        ''' </summary>
        Public Shared Sub GoToLastExportInPowerPoint(presentations As MsPowerPoint.Presentations, fullName As String, pptDestination As LorviLinLink.PowerPointExportLastDestination, uid As String)
            Dim pptPresentation As MsPowerPoint.Presentation = Nothing
            Try
                Try
                    pptPresentation = presentations.GetPresentation(fullName)
                    ' Office collections are 1-based, so index 1 is the presentation's first
                    ' window.
                    Dim documentWindow As MsPowerPoint.DocumentWindow = pptPresentation.Windows(1)
                    documentWindow.Activate()
                    If Not PowerPointExporter.WarnUnless(documentWindow.IsNormalOrSlideViewType()) Then
                        Return
                    End If

                    FocusOnSlide(pptPresentation, pptDestination.SlideId, uid)
                Catch ex As Exception
                    Logging.Log.[Error](String.Format("Failed to activate presentation {0}", fullName), ex)
                End Try
            Finally
                TryReleasePresentation(pptPresentation)
            End Try
        End Sub

        ''' <summary>
        ''' Activates the open document with this full name and selects the latest link with the uid.
        ''' Errors are logged rather than raised.
        ''' </summary>
        Public Shared Sub GoToLastExportInWord(documents As MsWord.Documents, fullName As String, uid As String)
            Try
                ' First throws when no open document has exactly this full name; the Catch below
                ' logs that case.
                Dim document As MsWord.Document = documents.Cast(Of MsWord.Document)().First(Function(d) d.FullName = fullName)
                document.Activate()
                FocusInDocument(document, uid)
            Catch ex As Exception
                Logging.Log.[Error](String.Format("Failed to activate document {0}", fullName), ex)
            End Try
        End Sub

        ''' <summary>
        ''' Forces release of the presentation's COM reference. Any exception raised while releasing
        ''' is swallowed, so the release step cannot fail the caller.
        ''' </summary>
        Private Shared Sub TryReleasePresentation(presentation As MsPowerPoint.Presentation)
            Try
                If presentation IsNot Nothing Then
                    Runtime.InteropServices.Marshal.FinalReleaseComObject(presentation)
                End If
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Searches in two steps: links on the last known slide first, then every exported item in
        ''' the presentation. If neither step finds a match, a not-found message is shown. Otherwise
        ''' the link is asked to select itself and is passed a callback that shows the
        ''' go-to-destination-failed message.
        ''' </summary>
        Private Shared Sub FocusOnSlide(presentation As MsPowerPoint.Presentation, lastKnownSlideId As Integer, uid As String)
            Dim slideOrNothing As MsPowerPoint.Slide = GetSlideFromLastKnownLocation(presentation, lastKnownSlideId)
            Dim links As List(Of LorviLinLink.LorviLinLinkBase) = OfficeObjectsWrappers.PowerPointApplicationWrapper.GetExportedItemsFromSlide(slideOrNothing)
            Dim linkOrNothing As LorviLinLink.LorviLinLinkBase = GetLatestLinkWithMatchingId(links, uid)
            If linkOrNothing Is Nothing Then
                Logging.Log.Info("link not found in last known slide location, scanning whole presentation...")
                links = OfficeObjectsWrappers.PowerPointApplicationWrapper.GetExportedDataFromPresentation(presentation)
                linkOrNothing = GetLatestLinkWithMatchingId(links, uid)
            End If
            If linkOrNothing Is Nothing Then
                UserDialog.ImpossibleActionMessage(Language.Messages.Instance.Excel.LinkNotFoundInFile)
            Else
                linkOrNothing.SelectLinkInPresentation(Sub() UserDialog.ImpossibleActionMessage(Language.Messages.Instance.Excel.GoToDestinationFailed))
            End If
        End Sub

        ''' <summary>
        ''' Sorts newest export first, so FirstOrDefault returns the most recent link with this uid.
        ''' Example: two links with uid "a" exported on different days give the later one. Returns
        ''' Nothing when no link matches.
        ''' </summary>
        Private Shared Function GetLatestLinkWithMatchingId(links As List(Of LorviLinLink.LorviLinLinkBase), uid As String) As LorviLinLink.LorviLinLinkBase
            Return links.OrderByDescending(Function(l) l.StoredSourceInformation.Id.GetLastExportDate()).FirstOrDefault(Function(l) l.StoredSourceInformation.Id.Uid = uid)
        End Function

        ''' <summary>
        ''' FindBySlideID throws when the id no longer exists, e.g. after the slide was deleted.
        ''' That case yields Nothing, so the caller falls back to a full scan.
        ''' </summary>
        Private Shared Function GetSlideFromLastKnownLocation(presentation As MsPowerPoint.Presentation, lastKnownSlideId As Integer) As MsPowerPoint.Slide
            Try
                Return presentation.Slides.FindBySlideID(lastKnownSlideId)
            Catch
                Logging.Log.Info("Cannot find slide. The slide may have been deleted.")
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Word has no last known location, so all exported data in the document is searched
        ''' directly.
        ''' </summary>
        Private Shared Sub FocusInDocument(document As MsWord.Document, uid As String)
            Dim links As List(Of LorviLinLink.LorviLinLinkBase) = OfficeObjectsWrappers.WordApplicationWrapper.GetExportedDataFromDocument(document)
            Dim linkOrNothing As LorviLinLink.LorviLinLinkBase = GetLatestLinkWithMatchingId(links, uid)
            If linkOrNothing Is Nothing Then
                UserDialog.ImpossibleActionMessage(Language.Messages.Instance.Excel.LinkNotFoundInFile)
            Else
                linkOrNothing.SelectLinkInPresentation(Sub() UserDialog.ImpossibleActionMessage(Language.Messages.Instance.Excel.GoToDestinationFailed))
            End If
        End Sub

    End Class
End Namespace
