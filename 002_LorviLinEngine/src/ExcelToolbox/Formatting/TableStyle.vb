Imports System.IO
Imports System.IO.Compression
Imports LorviLin.Common.Attributes

Namespace ExcelToolbox.Formatting
    ''' <summary>
    ''' One theme of the style library: what smart format gives each part of a table, the line,
    ''' border, fill, font, number format, width and height presets the cycling commands go
    ''' through, the chart style and the default font.
    ''' </summary>
    <Serializable()>
    <SerializedIn("StyleLibraryPersistence")>
    Public Class TableStyle

        ''' <summary>The parts of a table that smart format styles, each with its own formats.</summary>
        Public Enum SmartFormatItems
            FirstColumn
            FirstLine
            SecondLine
            ThirdLine
            OtherLines
            lastLine
            OtherColumns
        End Enum

        ''' <summary>
        ''' The formatting saved before a cycle or a smart format started, shared by every theme,
        ''' so that the end of a cycle (or a second smart format) gives it back.
        ''' </summary>
        Friend Shared ReadOnly UndoFormatting As New Lazy(Of UndoFormatting)(Function() New UndoFormatting())

        Public Property Name As String
        ''' <summary>The template workbook the theme was read from.</summary>
        Public Property templateFile As String
        Public Property LastModificationDate As String
        Public Property FontDefaut As String
        Public Property FontSizeDefault As Single

        Public Property SmartFormatActions As New Dictionary(Of SmartFormatItems, List(Of RngFormatItem))
        Public Property LineStyleList As New List(Of LineStyle)
        Public Property BorderFormatList As New List(Of LineStyle)
        Public Property ChartBorderList As New List(Of LineStyle)
        Public Property InteriorColorList As New List(Of RngFormatItem)
        Public Property NumFormatList As New List(Of RngFormatItem)
        Public Property FontList As New List(Of RngFormatItem)
        Public Property ColumnWidthList As New List(Of RngFormatItem)
        Public Property RowHeightList As New List(Of RngFormatItem)
        Public Property ChartFormat As New ChartStyle

        Public Function GetFonts() As List(Of RngFormatItem)
            Return FontList
        End Function

        Public Function GetChartBorderList() As List(Of LineStyle)
            Return If(ChartBorderList.Count > 0, ChartBorderList, BorderFormatList)
        End Function

        ''' <summary>The top border of a border style: the one a chart part, which has a single border, takes.</summary>
        Public Function GetTopBorderStyle(borderStyle As LineStyle) As RngBorderItem
            Dim top = borderStyle.Borders.FirstOrDefault(Function(b) b IsNot Nothing AndAlso b.Index = Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeTop)
            Return If(top, borderStyle.Borders.FirstOrDefault(Function(b) b IsNot Nothing))
        End Function

        Public Sub Rename(newName As String)
            Name = newName
        End Sub

        ''' <summary>
        ''' Gives the theme a new name inside its template workbook (an .xlsm file, a zip), where the
        ''' workbook's theme part carries it, so the theme read back from the file has that name.
        ''' </summary>
        Public Shared Sub ChangeThemeNameInExcelFile(name As String, excelFilePath As String)
            Using archive = ZipFile.Open(excelFilePath, ZipArchiveMode.Update)
                For Each entry In archive.Entries.Where(Function(e) e.FullName.StartsWith("xl/theme/", StringComparison.OrdinalIgnoreCase) AndAlso e.FullName.EndsWith(".xml", StringComparison.OrdinalIgnoreCase)).ToList()
                    Dim document As Xml.Linq.XDocument
                    Using stream = entry.Open()
                        document = Xml.Linq.XDocument.Load(stream)
                    End Using
                    document.Root.SetAttributeValue("name", name)
                    Dim fullName = entry.FullName
                    entry.Delete()
                    Using stream = archive.CreateEntry(fullName).Open()
                        document.Save(stream)
                    End Using
                Next
            End Using
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, TableStyle)
            Return other IsNot Nothing AndAlso other.Name = Name
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return If(Name, "").GetHashCode()
        End Function
    End Class
End Namespace
