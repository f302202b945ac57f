' Builds human-readable lines that describe a border style and exposes them as an array through
' IMetadata. The public constructor records the style index. It then summarises the first drawn
' border's color, weight and line style, and lists the index of each drawn border. A shared
' instance that holds a single label stands in for the case with no border.
Imports System.Drawing
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Common.Style.Colors
Imports stdole
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Stats.Tracking

Namespace Excel.MiseEnPage.GalleryBorder

    Public Class CustomBordersMetaData
        Implements IMetadata

        ''' <summary>
        ''' Shared instance built through the private constructor, so its metadata holds only the
        ''' label.
        ''' </summary>
        Public Shared ReadOnly NoBorderMetadata As CustomBordersMetaData = New CustomBordersMetaData("No Border")
        Private ReadOnly _items As List(Of String)

        Public ReadOnly Property Metadata As String() Implements IMetadata.Metadata
            Get
                ' Each read returns a new array, so callers cannot change the internal list
                ' through it.
                Return _items.ToArray()
            End Get
        End Property

        Friend Sub New(index As Integer, rngBorderItems As List(Of RngBorderItem))
            _items = New List(Of String)

            _items.Add(String.Format("Style index: {0}", index))
            InitFromItems(rngBorderItems)

        End Sub

        Private Sub New(specialAction As String)
            _items = New List(Of String) From {
                specialAction
            }
        End Sub

        Private Sub InitFromItems(rngBorderItems As List(Of RngBorderItem))

            ' Only the first border whose style is not None supplies the color, weight and style.
            ' When every border is None, the metadata keeps just the index line.
            Dim borderItem = rngBorderItems.Where(Function(item) item.lineStyle <> Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone).FirstOrDefault()
            If borderItem Is Nothing Then Return
            Dim htmlColor = Common.Style.Colors.ColorConverter.ConvertColorToHtmlHexa(borderItem.GetRgbColor())

            _items.Add($"Color: {htmlColor}")
            _items.Add($"Weight: {borderItem.Weight}")
            _items.Add($"LineStyle: {borderItem.lineStyle}")

            ' Indexes come from every drawn border, not only the first. For example, two drawn
            ' edges give one Borders line that names both, joined by a comma.
            Dim localize = rngBorderItems.Where(Function(item) item.lineStyle <> Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone).Select(Function(item) item.Index.ToString())

            _items.Add($"Borders: {String.Join(", ", localize)}")

        End Sub

    End Class

End Namespace
