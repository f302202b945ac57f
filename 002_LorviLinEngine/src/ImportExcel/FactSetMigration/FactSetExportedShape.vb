' Reads the FactSet XML tag stored on PowerPoint shapes and finds the matching Excel source in a
' given workbook. The constructor parses the tag's Main element into the export kind, the last
' workbook path and file name, a sheet defined name and a landmark. A FileType of 1 means a range
' and any other value means a chart object, and an empty sheet name turns the kind into a chart
' sheet. GetSourceIfAny then sends the lookup down one of three paths. Each path returns Nothing
' instead of throwing when the source cannot be found. GetAllFactSetShapes gathers every tagged
' shape in a presentation to feed this process.
Imports System.Xml
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.PowerpointToolbox.TagKeys

Namespace ImportExcel.FactSetMigration
    Friend Class FactSetExportedShape
        ''' <summary>
        ''' The tag whose presence marks a shape as a FactSet export; its value holds the XML that
        ''' the constructor parses.
        ''' </summary>
        Private Const FactSetTagName As String = "DMSOFTTAG"

        Public Sub New(ByVal sh As MsPowerPoint.Shape)
            PptShape = sh

            Dim tags = sh.Tags
            Dim xml As String = tags(FactSetTagName)
            Using reader = XmlReader.Create(New IO.StringReader(xml))
                ' All the attributes read below belong to the first Main element in the tag XML.
                reader.ReadToFollowing("Main")
                reader.MoveToAttribute("FileType")
                ' A FileType value of 1 gives Range; every other value gives ChartObject, which
                ' the SheetSlideName check below can still override.
                _exportType = If(reader.Value = 1, ExportType.Range, ExportType.ChartObject)
                reader.MoveToAttribute("Path")
                _LastFilepath = reader.Value
                reader.MoveToAttribute("FileName")
                _LastFileName = reader.Value
                reader.MoveToAttribute("Address")
                SourceLastAddress = reader.Value
                reader.MoveToAttribute("SheetSlideName")
                _SourceWorksheetRangeName = reader.Value
                ' With no sheet name, the source cannot be an embedded chart object or range, so
                ' the export is treated as a standalone chart sheet.
                If String.IsNullOrEmpty(_SourceWorksheetRangeName) Then
                    _exportType = ExportType.Chart
                End If
                reader.MoveToAttribute("Landmark")
                _Landmark = reader.Value
            End Using
        End Sub

        Public ReadOnly PptShape As MsPowerPoint.Shape
        Public ReadOnly Property Slide As MsPowerPoint.Slide
            Get
                Return PptShape.Parent
            End Get
        End Property

        ''' <summary>
        ''' Combines the stored folder and file name, so "C:\Reports" and "Q1.xlsx" give
        ''' "C:\Reports\Q1.xlsx". The migrator compares this value with Workbook.FullName to find an
        ''' open workbook.
        ''' </summary>
        Friend ReadOnly Property LastWbPath As String
            Get
                Return IO.Path.Combine(_LastFilepath, _LastFileName)
            End Get
        End Property

#Region "Private readonly fields"
        Private ReadOnly _exportType As ExportType
        Private ReadOnly _LastFilepath As String
        Private ReadOnly _LastFileName As String
        Public ReadOnly SourceLastAddress As String
        Private ReadOnly _SourceWorksheetRangeName As String
        Private ReadOnly _Landmark As String
#End Region


        ''' <summary>
        ''' Case Else can only be Chart, because the private enum has three members and the first
        ''' two have their own cases.
        ''' </summary>
        Public Function GetSourceIfAny(wb As MsExcel.Workbook) As IImportSource
            Select Case _exportType
                Case ExportType.Range
                    Return GetSourceRangeIfAny(wb)
                Case ExportType.ChartObject
                    Return GetSourceChartObjectIfAny(wb)
                Case Else
                    Debug.Assert(ExportType.Chart = _exportType)
                    Return GetSourceChartIfAny(wb)
            End Select
        End Function

        Private Function GetSourceRangeIfAny(wb As MsExcel.Workbook) As RangeSource
            Dim sourceWs = GetSourceWorksheet(wb)
            If sourceWs Is Nothing Then Return Nothing

            Try
                ' The landmark is used as an address or name that resolves within the source
                ' worksheet; an invalid one lands in the Catch.
                Dim sourceRange As MsExcel.Range = sourceWs.Range(_Landmark)
                Dim id = New ExportID(ExportTypes.Range)
                Return New RangeSource(id, sourceRange, Nothing)
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' SheetSlideName is looked up as a workbook defined name. The worksheet returned is the
        ''' one its range lives on, not a sheet with that name. A missing name, or one that does not
        ''' refer to a range, yields Nothing.
        ''' </summary>
        Private Function GetSourceWorksheet(wb As MsExcel.Workbook) As MsExcel.Worksheet
            Dim names = wb.Names
            Try
                Return names.Item(_SourceWorksheetRangeName).RefersToRange.Worksheet
            Catch
                Return Nothing
            End Try
        End Function

        Private Function GetSourceChartObjectIfAny(wb As MsExcel.Workbook) As ChartObjectSource
            Dim sourceWs = GetSourceWorksheet(wb)
            If sourceWs Is Nothing Then Return Nothing

            Try
                ' Here the landmark names the chart object on the worksheet.
                Dim sourceCO As MsExcel.ChartObject = sourceWs.ChartObjects(_Landmark)
                Dim id = New ExportID(ExportTypes.ChartObject)
                Return New ChartObjectSource(id, sourceCO.Chart)
            Catch
                Return Nothing
            End Try
        End Function

        Private Function GetSourceChartIfAny(wb As MsExcel.Workbook) As ChartSource
            Try
                ' If the landmark names a worksheet instead of a chart sheet, the conversion to
                ' Chart fails and the Catch returns Nothing.
                Dim sourceChart As MsExcel.Chart = wb.Sheets(_Landmark)
                Dim id = New ExportID(ExportTypes.Chart)
                Return New ChartSource(id, sourceChart)
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Visits only the top-level shapes of each slide, in slide order, and builds a wrapper for
        ''' each one that carries the FactSet tag.
        ''' </summary>
        Friend Shared Function GetAllFactSetShapes(pres As MsPowerPoint.Presentation) As List(Of FactSetExportedShape)
            Dim listProcessed As New List(Of FactSetExportedShape)

            For Each sld As MsPowerPoint.Slide In pres.Slides
                For Each sh As MsPowerPoint.Shape In sld.Shapes
                    If IsFactSetExport(sh) Then
                        listProcessed.Add(New FactSetExportedShape(sh))
                    End If
                Next
            Next

            Return listProcessed
        End Function

        Private Shared Function IsFactSetExport(sh As MsPowerPoint.Shape) As Boolean
            Return ShapesTags.IsFoundOnShape(sh, FactSetTagName)
        End Function

        Private Enum ExportType
            Range
            ChartObject
            Chart
        End Enum
    End Class
End Namespace
