' Holds one source cell and a fixed list of property copiers, and paints the chosen formatting
' from that cell onto a target range. Callers set entries in AppliedProperties to True, then call
' ApplyTo once per target.
Imports Microsoft.Office.Interop

Namespace ExcelToolbox.IntegratorTools.SmartPainter
    Friend Class SmartPainterXls
        ''' <summary>
        ''' Filled in the constructor with every PaintedProperty value set to False, so the lookup
        ''' in ApplyTo never misses a key.
        ''' </summary>
        Friend ReadOnly AppliedProperties As New Dictionary(Of PaintedProperty, Boolean)

        Private ReadOnly _sourceCell As MsExcel.Range
        Private ReadOnly _propertyCopiers As New List(Of IPropertyCopier)

        Public Sub New(source As MsExcel.Range)
            _sourceCell = source
            For Each t As PaintedProperty In [Enum].GetValues(GetType(PaintedProperty))
                AppliedProperties.Add(t, False)
            Next

            _propertyCopiers.Add(New WidthCopier())
            _propertyCopiers.Add(New HeightCopier())
            _propertyCopiers.Add(New FontCopier())
            _propertyCopiers.Add(New FontSizeCopier())
            _propertyCopiers.Add(New FontColor())
            _propertyCopiers.Add(New BordersCopier())
            _propertyCopiers.Add(New BackgroundColorCopier())
            _propertyCopiers.Add(New IndentCopier())
            _propertyCopiers.Add(New NumberFormatCopier())
        End Sub

        Friend Sub ApplyTo(range As MsExcel.Range)
            ' Copiers run in the order they were added, so width and height are set before fonts,
            ' borders and number format.
            For Each copier As IPropertyCopier In _propertyCopiers
                If AppliedProperties(copier.GetPaintedProperty()) Then
                    copier.CopyPropertyFromSourceToDestination(_sourceCell, range)
                End If
            Next
        End Sub
    End Class
End Namespace
