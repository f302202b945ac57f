' Captures an Excel worksheet's page setup into a serializable object: the margins, the six header
' and footer texts, and the six header and footer pictures. BuildFromPageSetup drives the work. It
' copies the workbook file to a temporary path and opens the copy with the Open XML SDK. For each
' picture slot, PrintPicture.BuildFromGraphicObject uses GetImageByTitle to find the image in the
' sheet's VML drawing parts, then saves it under the print images folder. Only after that are the
' margins and texts read straight from the interop PageSetup.
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports DocumentFormat.OpenXml
Imports LorviLin.Common.FileIO
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports Microsoft.Office.Interop

Namespace ExcelToolbox.Formatting
    <Serializable>
    <SerializedIn("StyleLibraryPersistence", Method.XmlSerializer, "")>
    Public Class PrintParameters

        Public BottomMargin As Double = 1.9
        Public TopMargin As Double = 1.9
        Public HeaderMargin As Double = 0.8
        Public FooterMargin As Double = 0.8
        Public LeftMargin As Double = 1.8
        Public RightMargin As Double = 1.8

        Public CenterFooter As String
        ''' <summary>
        ''' These defaults use Excel header and footer codes: the quoted font name selects Garamond,
        ''' then &amp;F inserts the file name, &amp;D the date and &amp;P the page number.
        ''' </summary>
        Public CenterHeader As String = _
            "&""Garamond""" & _
            "&F"
        Public LeftFooter As String = _
           "&""Garamond""" & _
               "&B&I Confidentiel &B&I"
        Public LeftHeader As String
        Public RightHeader As String = _
        "&""Garamond""" & _
        "&D"
        Public RightFooter As String = "&""Garamond""" & _
            "p. &P"

        Public CenterFooterPicture As PrintPicture = Nothing
        Public LeftFooterPicture As PrintPicture = Nothing
        Public LeftHeaderPicture As PrintPicture = Nothing
        Public RightFooterPicture As PrintPicture = Nothing
        Public CenterHeaderPicture As PrintPicture = Nothing
        Public RightHeaderPicture As PrintPicture = Nothing


        ''' <summary>
        ''' Describes one header or footer image: its size, copied from the Excel graphic, and the
        ''' file name, without folder, of an image file saved in the print images folder.
        ''' </summary>
        <Serializable>
        <SerializedIn("StyleLibraryPersistence", Method.XmlSerializer, "")>
        Public Class PrintPicture

            Public Height As Single
            Public Width As Single
            Public FileName As String

            ''' <summary>
            ''' Rebuilds the full path by joining the print images folder with FileName, so the
            ''' stored value does not depend on where that folder lives.
            ''' </summary>
            Friend ReadOnly Property FilePath As String
                Get
                    Return System.IO.Path.Combine(FileSystem.ExcelTableStylesPrintImages, FileName)
                End Get
            End Property

            ''' <summary>
            ''' Returns Nothing when the slot has no picture or its image can't be found in the
            ''' drawing parts; otherwise writes the image to filename in the print images folder and
            ''' returns a PrintPicture pointing at it.
            ''' </summary>
            Friend Shared Function BuildFromGraphicObject(pic As MsExcel.Graphic, smartPws As WorksheetPart,
                                                          filename As String) As PrintPicture

                Dim OriginalPathFile = ""
                ' Reading Filename can throw for an empty slot, so any exception is handled like
                ' an empty name.
                Try
                    OriginalPathFile = pic.Filename
                Catch
                End Try

                If (String.IsNullOrEmpty(OriginalPathFile)) Then Return Nothing

                Dim pPic As New PrintPicture With {.Height = pic.Height, .Width = pic.Width}

                ' The graphic's Filename is the lookup key matched against the VML title
                ' attribute.
                Dim originalImage = GetImageByTitle(smartPws, pic.Filename)

                If originalImage Is Nothing Then Return Nothing


                Dim sPath = System.IO.Path.Combine(FileSystem.ExcelTableStylesPrintImages, filename)
                ' The stream is decoded with System.Drawing and saved again, so the stored file is
                ' a newly written image rather than a byte copy of the package part; the source
                ' stream is closed only after the save.
                Dim imageTemp = System.Drawing.Image.FromStream(originalImage)
                imageTemp.Save(sPath)
                originalImage.Close()
                originalImage.Dispose()
                pPic.FileName = System.IO.Path.GetFileName(sPath)
                Return pPic

            End Function

            ''' <summary>
            ''' Parameterless constructor that lets the XmlSerializer rebuild instances.
            ''' </summary>
            Public Sub New()

            End Sub

            ''' <summary>
            ''' Scans each VML drawing part of the worksheet for the single imagedata element whose
            ''' office title equals Title. It returns the stream of the part that element's relid
            ''' points to, or Nothing if no part yields a relid.
            ''' </summary>
            Private Shared Function GetImageByTitle(smartPws As WorksheetPart, Title As String) As System.IO.Stream
                Dim mNamespaceUri As XNamespace = "urn:schemas-microsoft-com:vml"
                Dim mNamespaceUriOff As XNamespace = "urn:schemas-microsoft-com:office:office"
                Dim vmlParts = smartPws.GetPartsOfType(Of VmlDrawingPart)()
                For Each vmlPart In vmlParts
                    ' The VML is parsed into memory so that the part stream can be closed before
                    ' the search.
                    Dim vmlStream = vmlPart.GetStream()
                    Dim vml = XDocument.Load(vmlStream)
                    vmlStream.Close()
                    vmlStream.Dispose()
                    Dim imagedataElement As XElement
                    Dim relid As String
                    ' SingleOrDefault throws on several matches, and a missing match leaves
                    ' imagedataElement Nothing, so reading its attribute throws; both cases fall
                    ' into the retry.
                    Try
                        imagedataElement = vml.Descendants(mNamespaceUri + "imagedata") _
                                                  .SingleOrDefault(Function(p) p.Attribute(mNamespaceUriOff + "title") = Title)
                        relid = imagedataElement.Attribute(mNamespaceUriOff + "relid")
                    Catch
                        Try
                            ' The retry drops everything from the first dot, so logo.png becomes
                            ' logo; Title stays shortened for the remaining VML parts.
                            Title = Title.Split(".")(0)
                            imagedataElement = vml.Descendants(mNamespaceUri + "imagedata") _
                                                      .SingleOrDefault(Function(p) p.Attribute(mNamespaceUriOff + "title") = Title)
                            relid = imagedataElement.Attribute(mNamespaceUriOff + "relid")
                        Catch ex As Exception
                            ' When the retry also fails, the error is logged and the search stops
                            ' at once, without looking at later VML parts.
                            Logging.Log.Error("Printer" & " " & "GetImageByTitle", ex)
                            Return Nothing
                        End Try
                    End Try

                    If Not String.IsNullOrEmpty(relid) Then
                        Return vmlPart.GetPartById(relid).GetStream()
                    End If
                Next
                Return Nothing
            End Function
        End Class

        ''' <summary>
        ''' Fills this instance from an interop PageSetup; filename is the target name for extracted
        ''' pictures. Throws ErrorMessageException when the sheet named by the page setup's parent
        ''' is absent from the workbook package.
        ''' </summary>
        Friend Sub BuildFromPageSetup(pageSetup As MsExcel.PageSetup, filename As String)

            ' The SDK reads a copy under a random temporary name rather than the workbook's own
            ' file, so the copy reflects the workbook as last saved to disk.
            Dim filenameWorkbook = System.IO.Path.Combine(Common.Config.FileSystem.Temp, System.IO.Path.GetRandomFileName() + ".xlsm")
            ' The PageSetup's parent is the worksheet and its parent is the workbook, both reached
            ' through late binding.
            Dim workbook As MsExcel.Workbook = pageSetup.Parent.parent
            System.IO.File.Copy(workbook.FullName, filenameWorkbook)

            Dim spreadSheetDocument As SpreadsheetDocument = SpreadsheetDocument.Open(filenameWorkbook, False)
            Dim workbookPart As WorkbookPart = spreadSheetDocument.WorkbookPart
            ' Sheets are matched by exact, case-sensitive comparison with the worksheet's name.
            Dim sheet As Sheet = workbookPart.Workbook.Descendants(Of Sheet)().FirstOrDefault(
                Function(s) String.Equals(CStr(s.Name), CStr(pageSetup.Parent.name)))
            If (sheet Is Nothing) Then _
                Throw New ErrorMessageException(Messages.Instance.Common.LorviLinCustomizationCorrupted)
            Dim smartPSh As WorksheetPart = workbookPart.GetPartById(sheet.Id)
            ExtractImagesFromWorksheet(pageSetup, smartPSh, filename)
            spreadSheetDocument.Close()
            spreadSheetDocument.Dispose()
            spreadSheetDocument = Nothing
            ' Finalizers are run and memory is collected twice so that lingering handles on the
            ' temporary copy are released before the delete attempt.
            GC.WaitForPendingFinalizers()
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            FileDeleter.TrySaferDelete(filenameWorkbook)

            ' Margins and texts are read directly from Excel after the images, replacing every
            ' default field value.
            SetMargins(pageSetup)
            SetHeadersAndFOoters(pageSetup)
        End Sub

        Private Sub ExtractImagesFromWorksheet(pageSetup As MsExcel.PageSetup, smartPSh As WorksheetPart, filename As String)
            CenterFooterPicture = PrintPicture.BuildFromGraphicObject(pageSetup.CenterFooterPicture, smartPSh, filename)

            CenterHeaderPicture = PrintPicture.BuildFromGraphicObject(pageSetup.CenterHeaderPicture, smartPSh, filename)

            LeftHeaderPicture = PrintPicture.BuildFromGraphicObject(pageSetup.LeftHeaderPicture, smartPSh, filename)
            LeftFooterPicture = PrintPicture.BuildFromGraphicObject(pageSetup.LeftFooterPicture, smartPSh, filename)
            RightFooterPicture = PrintPicture.BuildFromGraphicObject(pageSetup.RightFooterPicture, smartPSh, filename)
            RightHeaderPicture = PrintPicture.BuildFromGraphicObject(pageSetup.RightHeaderPicture, smartPSh, filename)
        End Sub

        Private Sub SetMargins(pageSetup As MsExcel.PageSetup)
            BottomMargin = pageSetup.BottomMargin
            TopMargin = pageSetup.TopMargin
            HeaderMargin = pageSetup.HeaderMargin
            FooterMargin = pageSetup.FooterMargin
            LeftMargin = pageSetup.LeftMargin
            RightMargin = pageSetup.RightMargin
        End Sub

        Private Sub SetHeadersAndFOoters(ps As MsExcel.PageSetup)

            ' An empty or Nothing value from Excel is stored as an empty string, so a blank Excel
            ' slot clears the default text and no text field is Nothing after this method.
            If String.IsNullOrEmpty(ps.LeftHeader) Then _
                    LeftHeader = "" Else LeftHeader = ps.LeftHeader

            If String.IsNullOrEmpty(ps.CenterHeader) Then _
                    CenterHeader = "" Else CenterHeader = ps.CenterHeader

            If String.IsNullOrEmpty(ps.RightHeader) Then _
                    RightHeader = "" Else RightHeader = ps.RightHeader

            If String.IsNullOrEmpty(ps.LeftFooter) Then _
                    LeftFooter = "" Else LeftFooter = ps.LeftFooter

            If String.IsNullOrEmpty(ps.CenterFooter) Then _
                    CenterFooter = "" Else CenterFooter = ps.CenterFooter

            If String.IsNullOrEmpty(ps.RightFooter) Then _
                    RightFooter = "" Else RightFooter = ps.RightFooter
        End Sub

        ''' <summary>
        ''' Sets every field from its argument, including Nothing for absent pictures; no value is
        ''' checked.
        ''' </summary>
        Public Sub New(bottomMargin As Double, topMargin As Double, headerMargin As Double, footerMargin As Double, leftMargin As Double, rightMargin As Double, centerFooter As String, centerHeader As String, leftFooter As String, leftHeader As String, rightHeader As String, rightFooter As String, centerFooterPicture As PrintPicture, leftFooterPicture As PrintPicture, leftHeaderPicture As PrintPicture, rightFooterPicture As PrintPicture, centerHeaderPicture As PrintPicture, rightHeaderPicture As PrintPicture)
            Me.BottomMargin = bottomMargin
            Me.TopMargin = topMargin
            Me.HeaderMargin = headerMargin
            Me.FooterMargin = footerMargin
            Me.LeftMargin = leftMargin
            Me.CenterFooter = centerFooter
            Me.RightMargin = rightMargin
            Me.LeftFooter = leftFooter
            Me.CenterHeader = centerHeader
            Me.LeftHeader = leftHeader
            Me.RightHeader = rightHeader
            Me.RightFooter = rightFooter
            Me.CenterFooterPicture = centerFooterPicture
            Me.LeftFooterPicture = leftFooterPicture
            Me.LeftHeaderPicture = leftHeaderPicture
            Me.RightFooterPicture = rightFooterPicture
            Me.CenterHeaderPicture = centerHeaderPicture
            Me.RightHeaderPicture = rightHeaderPicture
        End Sub

        ''' <summary>
        ''' Leaves the field defaults in place until BuildFromPageSetup overwrites them.
        ''' </summary>
        Friend Sub New()

        End Sub
    End Class
End Namespace
