' Reads the table styles stored by the Excel formatting library and turns each one into a
' PowerPoint table style, then saves the results in a table style repository.
' ImportWithNotifications shows a wait window, and the conversion itself runs through the
' main-thread dispatcher. For each Excel style, FromExcel builds row styles for the first, other
' and last lines out of the style's line, row-height and border actions. Colours that are linked
' to a theme are looked up in the active presentation's slide master, and the thumbnail is drawn
' on its first slide, so an open presentation with at least one slide is needed. A style that
' fails to convert is logged and skipped, and the others still go through.
Option Strict On
Option Explicit On

Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Style.Colors
Imports LorviLin.Engine.Excel.MiseEnPage.DTO
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Namespace PowerPoint.ShapeManipulation.TableStyles.Creators
Public Class ExcelTableStyleImporter

    ''' <summary>
    ''' Chooses which Excel border indexes GetBorders keeps: IsInnerBorder for cell borders and
    ''' IsOuterBorder for the row's outer borders.
    ''' </summary>
    Private Delegate Function BorderFilter(index As Microsoft.Office.Interop.Excel.XlBordersIndex) As Boolean

    ''' <summary>
    ''' Receives every converted style in ImportWithNotifications, one Add call per style.
    ''' </summary>
    Private ReadOnly _tableStyleRepository As ITableStyleRepository
    ''' <summary>
    ''' Gives access to the active presentation, which is used for theme colour lookup and thumbnail
    ''' drawing.
    ''' </summary>
    Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application

    ''' <summary>
    ''' Stores the dependencies only; no Office work happens until ImportWithNotifications is
    ''' called.
    ''' </summary>
    Public Sub New(tableStyleRepository As ITableStyleRepository,
                   application As Microsoft.Office.Interop.PowerPoint.Application)
        _tableStyleRepository = tableStyleRepository
        _application = application
    End Sub

    ''' <summary>
    ''' Runs the whole import behind a wait window and shows a success toast only when at least one
    ''' style was converted. The toast is displayed before the styles are added to the repository,
    ''' so its message does not depend on those Add calls succeeding.
    ''' </summary>
    Public Sub ImportWithNotifications(toasterDisplayer As IToasterDisplayer)
        Dim tableStyles As List(Of TableStyle) = ImportWithWaitWindow()
        If tableStyles.Count <> 0 Then
            Dim toasterModel = New Tools.UI.WPF.Toasters.ViewModels.ToasterViewModel(Language.Messages.PowerPoint.ShapeManipulation.ShapeStyles.TableStylesSuccessfullyCreated, "")
            toasterDisplayer.Display(toasterModel, Nothing)
        End If

        ' Each style is added separately, in the order Import produced them.
        tableStyles.ForEach(Sub(style)
                                _tableStyleRepository.Add(style)
                            End Sub)

    End Sub


    ''' <summary>
    ''' Returns the list that the import function writes through its closure. When the dialog
    ''' returns normally, result holds whatever Import produced, and that list may be empty.
    ''' </summary>
    Private Function ImportWithWaitWindow() As List(Of TableStyle)
        Dim result As List(Of TableStyle) = Nothing
        Dim importFunction = Function(display As IStatusDisplay, dispatcher As Tools.Async.IThreadDispatcher) As Task

                                 ' Blocks on Result until the main-thread dispatcher has finished
                                 ' Import, so result is set before the completed task is returned
                                 ' to the wait window.
                                 result = Engine.Instance.MainThreadDispatcher _
                                     .InvokeAsync(Function() Import()).Result
                                 Return Task.FromResult(0)

                             End Function

        Dim vm = New AsyncWaitWindowViewModel(Language.Messages.PowerPoint.ShapeManipulation.ShapeStyles.PreparingTableStyles,
                                              Language.Messages.PowerPoint.ShapeManipulation.ShapeStyles.CreatingTableStyles)

        ' Wraps the engine's main dispatcher in the thread-dispatcher type that
        ' AsyncWaitWindowAction expects.
        Dim mainDispatcher As New Tools.Async.ThreadDispatcher(Engine.Instance.MainThreadDispatcher)
        Dim waitAction As New AsyncWaitWindowAction(importFunction, vm, mainDispatcher)
        Dim waitWindow As New AsyncWaitWindow(vm, waitAction, Engine.Instance)
        ' ErrorHandling.PassThrough is passed to the dialog call here, and ImportWithWaitWindow
        ' reads result right after it.
        waitWindow.ShowTransitoryDialog(ErrorHandling.PassThrough)

        Return result
    End Function


    ''' <summary>
    ''' Converts every Excel table style in the loaded library one at a time. The try block covers a
    ''' single style, so one bad style does not stop the rest.
    ''' </summary>
    Private Function Import() As List(Of TableStyle)
        ' The state flag is set before anything is loaded, so it stays True even when every
        ' conversion fails.
        Config.LocalSettings.SystemState.Instance.ExcelTableStylesImportedInPowerPoint = True

        Dim tableStyles As IList(Of ExcelToolbox.Formatting.TableStyle) =
                ExcelToolbox.Formatting.StyleLibraryPersistence.Load(Nothing).Themes
        Dim result As New List(Of TableStyle)
        For Each excelStyle As ExcelToolbox.Formatting.TableStyle In tableStyles
            Try
                ' Excel's style is first turned into the MiseEnPage DTO, which exposes
                ' SmartFormatActions per line; FromExcel then builds the PowerPoint-side DTO from
                ' it.
                Dim lorviLinStyle As Styles.Serializable.TableStyleDTO = FromExcel(Excel.MiseEnPage.DTO.TableStyleDTO.CreateFrom(excelStyle))
                ' The sanitized name is used for the new style, while the log lines keep the raw
                ' Excel name.
                Dim tableStyle As New TableStyle(lorviLinStyle, Sanitize(excelStyle.Name))

                result.Add(tableStyle)
                Log.Info(String.Format("Successfully converted '{0}'", excelStyle.Name))
            Catch ex As Exception
                Log.[Error](String.Format("Could not convert '{0}'", excelStyle.Name), ex)
            End Try
        Next
        Return result

    End Function

    ''' <summary>
    ''' Removes every character that Path reports as invalid in file names, so "A/B:C" becomes
    ''' "ABC".
    ''' </summary>
    Private Shared Function Sanitize(name As String) As String
        Return name.ReplaceAll(System.IO.Path.GetInvalidFileNameChars(), System.String.Empty)
    End Function

    ''' <summary>
    ''' Builds four row styles plus a fill and a thumbnail. The second and third row styles are both
    ''' built from the OtherLines format items with the same height.
    ''' </summary>
    Private Function FromExcel(tableStyle As Excel.MiseEnPage.DTO.TableStyleDTO) As Styles.Serializable.TableStyleDTO

        Dim firstLineHeight As Single = GetHeight(tableStyle, ExcelToolbox.Formatting.TableStyle.SmartFormatItems.FirstLine)
        Dim otherLineHeight As Single = GetHeight(tableStyle, ExcelToolbox.Formatting.TableStyle.SmartFormatItems.OtherLines)
        Dim lastLineHeight As Single = GetHeight(tableStyle, ExcelToolbox.Formatting.TableStyle.SmartFormatItems.lastLine)

        Dim tableStyleDTO = New Styles.Serializable.TableStyleDTO _
                     (GetRowStyle(tableStyle, firstLineHeight, ExcelToolbox.Formatting.TableStyle.SmartFormatItems.FirstLine),
                     GetRowStyle(tableStyle, otherLineHeight, ExcelToolbox.Formatting.TableStyle.SmartFormatItems.OtherLines),
                     GetRowStyle(tableStyle, otherLineHeight, ExcelToolbox.Formatting.TableStyle.SmartFormatItems.OtherLines),
                     GetRowStyle(tableStyle, lastLineHeight, ExcelToolbox.Formatting.TableStyle.SmartFormatItems.lastLine),
                     New FillStyle(Nothing, 1),
                     Nothing)

        ' The thumbnail is drawn from the finished DTO, so it has to be built after every row
        ' style is in place.
        tableStyleDTO.Thumbnail = BuildThumbnail(tableStyleDTO)
        Return tableStyleDTO
    End Function

    ''' <summary>
    ''' Combines one Excel line's formatting into a RowStyle. The header cell uses the first-column
    ''' font and alignment, the other cell uses the other-column variants, and both cells share the
    ''' same fill and inner border dictionary.
    ''' </summary>
    Private Function GetRowStyle(tableStyle As Excel.MiseEnPage.DTO.TableStyleDTO, rowHeight As Single, line As ExcelToolbox.Formatting.TableStyle.SmartFormatItems) As RowStyle

        ' If the line has no LineStyleDTO, this returns Nothing and the following member accesses
        ' throw. Import catches that exception and skips the style.
        Dim lineStyle As LineStyleDTO = GetLineStyle(tableStyle, line)

        Dim fillStyle As FillStyle = GetFill(lineStyle)

        ' Inner borders go into the cells and outer borders go into the row's OuterBordersStyle.
        ' Excel's top and bottom edges pass both filters, so they appear in both dictionaries.
        Dim borders As Dictionary(Of Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle) =
            GetBorders(lineStyle, AddressOf IsInnerBorder)
        Dim outerBorders As Dictionary(Of Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle) =
            GetBorders(lineStyle, AddressOf IsOuterBorder)

        Dim charStyle As IFontStyle = GetFontStyle(lineStyle.Font)

        ' Falls back to the table's default font name and size when the line defines no font.
        charStyle = If(charStyle, GetDefaultFont(tableStyle))

        Dim charStyleOtherColumns As IFontStyle = GetFontStyle(lineStyle.FontDTOOtherColumns)
        ' Other columns inherit the header font, which may itself be the default, when they have
        ' no font of their own.
        charStyleOtherColumns = If(charStyleOtherColumns, charStyle)

        ' A single vertical alignment is shared by both cells, while horizontal alignment differs
        ' per column group.
        Dim vAlign As Microsoft.Office.Interop.Excel.XlVAlign = lineStyle.Align.VerticalAlign
        Dim alignmentStyle As IAlignmentStyle = GetAlignmentStyle(lineStyle.Align.AlignmentFirstColumns, vAlign)
        Dim alignmentStyleOtherColumns As IAlignmentStyle = GetAlignmentStyle(lineStyle.Align.AlignmentOtherColumns, vAlign)

        Return New RowStyle() With {
                    .HeaderCellStyle = New CellStyle() With {
                                                        .BordersStyle = borders,
                                                        .FillStyle = fillStyle,
                                                        .FontStyle = charStyle,
                                                        .AlignmentStyle = alignmentStyle
                },
                    .CellStyle = New CellStyle() With {
                                                        .BordersStyle = borders,
                                                        .FillStyle = fillStyle,
                                                        .FontStyle = charStyleOtherColumns,
                                                        .AlignmentStyle = alignmentStyleOtherColumns
                },
                    .OuterBordersStyle = outerBorders,
                    .RelativeHeight = rowHeight
        }
    End Function

    ''' <summary>
    ''' Maps both Excel alignment axes into one PowerPoint alignment object.
    ''' </summary>
    Private Shared Function GetAlignmentStyle(horizontalAlignment As Microsoft.Office.Interop.Excel.XlHAlign,
                                              verticalAlignment As Microsoft.Office.Interop.Excel.XlVAlign) As IAlignmentStyle
        Return New AlignmentStyle() With {
            .HorizontalAlignment = ToPowerPointHorizontalAlignment(horizontalAlignment),
            .VerticalAlignment = ToPowerPointVerticalAlignment(verticalAlignment)
        }
    End Function

    ''' <summary>
    ''' Any vertical alignment other than top, center or bottom, for example justify or distributed,
    ''' falls back to top.
    ''' </summary>
    Private Shared Function ToPowerPointVerticalAlignment(alignment As Microsoft.Office.Interop.Excel.XlVAlign) As Microsoft.Office.Core.MsoVerticalAnchor
        Select Case alignment
            Case Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignTop
                Return Microsoft.Office.Core.MsoVerticalAnchor.msoAnchorTop

            Case Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignCenter
                Return Microsoft.Office.Core.MsoVerticalAnchor.msoAnchorMiddle

            Case Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignBottom
                Return Microsoft.Office.Core.MsoVerticalAnchor.msoAnchorBottom

            Case Else
                Return Microsoft.Office.Core.MsoVerticalAnchor.msoAnchorTop

        End Select
    End Function

    ''' <summary>
    ''' Any horizontal alignment other than right, left or center, for example general or justify,
    ''' falls back to left.
    ''' </summary>
    Private Shared Function ToPowerPointHorizontalAlignment(
        alignment As Microsoft.Office.Interop.Excel.XlHAlign) As Microsoft.Office.Interop.PowerPoint.PpParagraphAlignment
        Select Case alignment
            Case Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignRight
                Return Microsoft.Office.Interop.PowerPoint.PpParagraphAlignment.ppAlignRight

            Case Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                Return Microsoft.Office.Interop.PowerPoint.PpParagraphAlignment.ppAlignLeft

            Case Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
                Return Microsoft.Office.Interop.PowerPoint.PpParagraphAlignment.ppAlignCenter

            Case Else
                Return Microsoft.Office.Interop.PowerPoint.PpParagraphAlignment.ppAlignLeft

        End Select
    End Function

    ''' <summary>
    ''' Returns the first LineStyleDTO among the actions recorded for the given line, or Nothing if
    ''' there is none.
    ''' </summary>
    Private Shared Function GetLineStyle(tableStyle As Excel.MiseEnPage.DTO.TableStyleDTO,
                                         line As ExcelToolbox.Formatting.TableStyle.SmartFormatItems) As LineStyleDTO
        Return tableStyle.SmartFormatActions(line).OfType(Of LineStyleDTO)().FirstOrDefault()
    End Function

    ''' <summary>
    ''' Packs the font's colour fields into an RngInteriorDTO so that text colour goes through the
    ''' same theme and OLE logic in GetColor as fills do. A null font returns Nothing, which lets
    ''' callers fall back to another font.
    ''' </summary>
    Private Function GetFontStyle(font As RngFontDTO) As IFontStyle
        If font Is Nothing Then
            Return Nothing
        End If
        Dim interior As New RngInteriorDTO(
        font.LinkedToTheme,
            False,
            font.OThemeColor,
            font.OTintAndShade,
            False,
            Microsoft.Office.Interop.Excel.XlPattern.xlPatternAutomatic,
            font.Color)
        ' Underline is True for any Excel underline style except none, so single and double
        ' underline both map to True.
        Return New FontStyle() With {
            .Name = font.Name,
            .Color = GetColor(interior),
            .Size = font.Size,
            .Bold = font.Bold,
            .Underline = (font.Underlined <> Microsoft.Office.Interop.Excel.XlUnderlineStyle.xlUnderlineStyleNone),
            .Italic = font.Italic
        }
    End Function

    ''' <summary>
    ''' Uses the table's default name and size with OLE colour 0 and leaves the bold, italic and
    ''' underline settings unset.
    ''' </summary>
    Private Shared Function GetDefaultFont(tableStyle As Excel.MiseEnPage.DTO.TableStyleDTO) As IFontStyle
        Return New FontStyle() With {
            .Name = tableStyle.FontDefaut,
            .Color = RgbColorStyle.FromOle(0),
            .Size = tableStyle.FontSizeDefault
        }
    End Function

    ''' <summary>
    ''' The fill colour comes from the line's interior, which becomes white when the interior is
    ''' missing.
    ''' </summary>
    Private Function GetFill(lineStyle As LineStyleDTO) As FillStyle
        Return New FillStyle(GetColor(lineStyle.InteriorDTO), 0)
    End Function

    ''' <summary>
    ''' Picks the colour source. A null interior gives white, and a theme lookup happens only when
    ''' the colour is linked to a theme and OColor is 0. Example: an interior with LinkedToTheme
    ''' True and a nonzero OColor skips the theme and converts the OLE value directly.
    ''' </summary>
    Private Function GetColor(interior As RngInteriorDTO) As RgbColorStyle
        If interior Is Nothing Then
            Return New RgbColorStyle() With {.RGB = "#FFFFFF"}
        End If
        Dim c As Integer = CInt(interior.OColor)
        Dim white As Boolean = (c = 0)
        If (Not interior.LinkedToTheme) OrElse (Not white) Then
            Return RgbColorStyle.FromOle(c)
        End If

        Dim color As RgbColorStyle = GetColorFromTheme(interior)

        Return color
    End Function

    ''' <summary>
    ''' Resolves the theme colour and its tint or shade against the active presentation's slide
    ''' master, so the result follows the current presentation's theme rather than the workbook's.
    ''' </summary>
    Private Function GetColorFromTheme(interior As RngInteriorDTO) As RgbColorStyle
        Dim themeColor As Microsoft.Office.Interop.Excel.XlThemeColor = interior.OThemeColor
        Dim tintAndShade As Double = interior.OTintAndShade

        Dim themeRgbColor As System.Drawing.Color = ColorConverter.ThemeToRgbColor(
            _application.ActivePresentation.SlideMaster.Theme.ThemeColorScheme, themeColor, tintAndShade)


        ' Passes through ARGB to convert from System.Drawing.Color into the style's colour type.
        Return RgbColorStyle.FromArgb(themeRgbColor.ToArgb())
    End Function

    ''' <summary>
    ''' Takes the height from the first RngRowHeightDTO of the line. When the line has none, height
    ''' is Nothing and Value throws, which causes the style to be skipped in Import. The Double is
    ''' narrowed to Single.
    ''' </summary>
    Private Shared Function GetHeight(tableStyle As Excel.MiseEnPage.DTO.TableStyleDTO, line As ExcelToolbox.Formatting.TableStyle.SmartFormatItems) As Single

        Dim height As Double? = tableStyle.SmartFormatActions(line).OfType(Of RngRowHeightDTO)().FirstOrDefault()?.MyRowHeight
        Return CSng(height.Value)
    End Function

    Private Function BuildThumbnail(tableStyleDTO As Styles.Serializable.TableStyleDTO) As String
        ' Interop collections are 1-based, so this is the first slide; the presentation must
        ' contain at least one slide.
        Dim slide As Microsoft.Office.Interop.PowerPoint.Slide = _application.ActivePresentation.Slides(1)
        Return TableStyleThumbnailCreator.GetThumbnail(slide.Shapes, tableStyleDTO)
    End Function

    ''' <summary>
    ''' Keeps the Excel borders accepted by the filter and expands each one into one or two
    ''' PowerPoint sides. For example, inner borders holding xlInsideVertical and xlEdgeTop give
    ''' Left, Right and Top, and AddMissingBorders then adds Bottom as NoBorder.
    ''' </summary>
    Private Shared Function GetBorders(lineStyle As LineStyleDTO,
                                       filter As BorderFilter) As Dictionary(Of Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle)


        Dim result = lineStyle.Borders _
            .Where(Function(border) filter(border.Index)) _
            .SelectMany(Function(border) ToPowerPoint(border.Index, border)) _
            .ToDictionary(Function(kvp) kvp.Item1,
                          Function(kvp) kvp.Item2)
        AddMissingBorders(result)
        Return result
    End Function

    ''' <summary>
    ''' Ensures that top, left, bottom and right all have an entry by filling gaps with NoBorder.
    ''' Existing entries are left unchanged, and diagonals are not added when they are absent.
    ''' </summary>
    Private Shared Sub AddMissingBorders(borderStyles As Dictionary(Of Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle))
        Dim pptBorderTypes() = {Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderTop,
                                Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderLeft,
                                Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderBottom,
                                Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderRight}


        For Each t In pptBorderTypes
            If Not borderStyles.ContainsKey(t) Then
                borderStyles(t) = Serializable.BorderStyle.NoBorder
            End If
        Next
    End Sub

    ''' <summary>
    ''' Accepts only the four outer edges of the Excel range.
    ''' </summary>
    Private Shared Function IsOuterBorder(index As Microsoft.Office.Interop.Excel.XlBordersIndex) As Boolean
        Select Case index
            Case Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeLeft,
                 Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeTop,
                 Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom,
                 Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Accepts the inside vertical line, the top and bottom edges and both diagonals. Left and
    ''' right edges and the inside horizontal line are rejected.
    ''' </summary>
    Private Shared Function IsInnerBorder(index As Microsoft.Office.Interop.Excel.XlBordersIndex) As Boolean
        Select Case index
            Case Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideVertical,
                 Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeTop,
                 Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom,
                 Microsoft.Office.Interop.Excel.XlBordersIndex.xlDiagonalUp,
                 Microsoft.Office.Interop.Excel.XlBordersIndex.xlDiagonalDown
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Maps one Excel border index to PowerPoint sides. Inside lines fan out to both opposite sides
    ''' and share one style instance, while edges and diagonals map one-to-one.
    ''' </summary>
    Private Shared Function ToPowerPoint(index As Microsoft.Office.Interop.Excel.XlBordersIndex,
                                         border As RngBorderItemDTO) As IEnumerable(Of (Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle))
        Dim borderStyle As IBorderStyle = ToPowerPoint(border)
        Select Case index
            Case Microsoft.Office.Interop.Excel.XlBordersIndex.xlDiagonalDown
                Return New (Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle)() _
                { _
                 (Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderDiagonalDown, borderStyle) _
                }

            Case Microsoft.Office.Interop.Excel.XlBordersIndex.xlDiagonalUp
                Return New (Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle)() _
                { _
                 (Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderDiagonalUp, borderStyle) _
                }

            Case Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeLeft
                Return New (Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle)() _
                { _
                 (Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderLeft, borderStyle) _
                }

            Case Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeTop
                Return New (Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle)() _
                { _
                 (Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderTop, borderStyle) _
                }

            Case Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom
                Return New (Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle)() _
                { _
                 (Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderBottom, borderStyle) _
                }

            Case Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight
                Return New (Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle)() _
                { _
                 (Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderRight, borderStyle) _
                }

            Case Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideHorizontal
                Return New (Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle)() _
                { _
                 (Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderTop, borderStyle),
                 (Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderBottom, borderStyle) _
                }

            Case Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideVertical
                Return New (Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle)() _
                { _
                 (Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderLeft, borderStyle) _
                 , (Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderRight, borderStyle) _
                }
            Case Else
                ' An unmapped index ends the conversion of this whole style through Import's
                ' catch.
                Throw New System.ComponentModel.InvalidEnumArgumentException("index", index, GetType(Microsoft.Office.Interop.Excel.XlBordersIndex))
        End Select
    End Function

    ''' <summary>
    ''' Builds a fully opaque border whose colour comes straight from the OLE value, so border
    ''' colours never go through theme lookup.
    ''' </summary>
    Private Shared Function ToPowerPoint(borderAction As RngBorderItemDTO) As IBorderStyle
        Dim borderStyle As New BorderStyle()
        borderStyle.Transparency = 0

        borderStyle.Color = RgbColorStyle.FromOle(borderAction.Color)

        borderStyle.Weight = GetWidth(borderAction)
        borderStyle.DashStyle = GetDashStyle(borderAction)
        Return borderStyle
    End Function

    ''' <summary>
    ''' Converts Excel weights to PowerPoint line widths: hairline and thin give 1, medium gives 2,
    ''' and thick gives 3. A thick double line gives 1 instead, so xlThick with xlDouble yields 1.
    ''' Any other weight throws.
    ''' </summary>
    Private Shared Function GetWidth(rngBorderItem As RngBorderItemDTO) As Single
        Select Case rngBorderItem.Weight
            Case Microsoft.Office.Interop.Excel.XlBorderWeight.xlMedium
                Return 2

            Case Microsoft.Office.Interop.Excel.XlBorderWeight.xlThick
                Return If(rngBorderItem.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlDouble, 1, 3)

            Case Microsoft.Office.Interop.Excel.XlBorderWeight.xlHairline, Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin
                Return 1

            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException("Weight", rngBorderItem.Weight,
                                                             GetType(Microsoft.Office.Interop.Excel.XlBorderWeight))
        End Select
    End Function

    ''' <summary>
    ''' Converts Excel line styles to dash styles. None and double both become solid, and a
    ''' continuous hairline becomes round dots, which GetWidth draws 1 wide. Any unlisted line style
    ''' throws, which causes the style to be skipped.
    ''' </summary>
    Private Shared Function GetDashStyle(rngBorderItem As RngBorderItemDTO) As Microsoft.Office.Core.MsoLineDashStyle

        Select Case rngBorderItem.LineStyle
            Case Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone, Microsoft.Office.Interop.Excel.XlLineStyle.xlDouble
                Return Microsoft.Office.Core.MsoLineDashStyle.msoLineSolid

            Case Microsoft.Office.Interop.Excel.XlLineStyle.xlDash
                Return Microsoft.Office.Core.MsoLineDashStyle.msoLineDash

            ' Excel's dotted line is drawn with PowerPoint's square-dot pattern.
            Case Microsoft.Office.Interop.Excel.XlLineStyle.xlDot
                Return Microsoft.Office.Core.MsoLineDashStyle.msoLineSquareDot

            Case Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                Return If(rngBorderItem.Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlHairline,
                    Microsoft.Office.Core.MsoLineDashStyle.msoLineRoundDot,
                    Microsoft.Office.Core.MsoLineDashStyle.msoLineSolid)

            ' Slanted dash-dot has no separate PowerPoint pattern here and shares plain dash-dot.
            Case Microsoft.Office.Interop.Excel.XlLineStyle.xlDashDot,
                 Microsoft.Office.Interop.Excel.XlLineStyle.xlSlantDashDot
                Return Microsoft.Office.Core.MsoLineDashStyle.msoLineDashDot

            Case Microsoft.Office.Interop.Excel.XlLineStyle.xlDashDotDot
                Return Microsoft.Office.Core.MsoLineDashStyle.msoLineDashDotDot

            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException("LineStyle", rngBorderItem.LineStyle,
                                                             GetType(Microsoft.Office.Interop.Excel.XlLineStyle))
        End Select
    End Function
End Class
End Namespace
