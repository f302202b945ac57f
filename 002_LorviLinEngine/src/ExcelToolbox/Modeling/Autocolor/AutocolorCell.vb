' Wraps one worksheet cell range and hands out its Font and Interior objects. Each is read from
' the range only on first access, and the cached object is reused after that, so repeated
' formatting reads avoid asking Excel again.
Imports Fn = Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Modeling.Autocolor

    Friend Class AutocolorCell
        Private ReadOnly _cell As Fn.Range
        Private _font As Fn.Font
        Private _interior As Fn.Interior

        Public ReadOnly Property Cell As Fn.Range
            Get
                Return _cell
            End Get
        End Property

        Public ReadOnly Property Font As Fn.Font
            Get
                GetFontIfNeeded()
                Return _font
            End Get
        End Property

        Public ReadOnly Property Interior As Fn.Interior
            Get
                GetInteriorIfNeeded()
                Return _interior
            End Get
        End Property

        Public Sub New(ByVal cell As Fn.Range)
            _cell = cell
        End Sub


        Private Sub GetInteriorIfNeeded()
            ' Nothing here means the interior has not been fetched yet. Once assigned, the field
            ' is never reset for the life of this wrapper.
            If _interior Is Nothing Then
                _interior = _cell.Interior
            End If
        End Sub

        Private Sub GetFontIfNeeded()
            If _font Is Nothing Then
                _font = _cell.Font
            End If
        End Sub
    End Class
End Namespace
