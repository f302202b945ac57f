Namespace Tools.Office
    ''' <summary>
    ''' Replaces one colour by another (both as OLE colours, the form Office colour properties
    ''' use) in Office formatting objects, reached late-bound so one class serves every host.
    ''' </summary>
    Friend Class OfficeColorReplacer
        Implements IOfficeColorReplacer

        Private ReadOnly _fromColorOle As Integer
        Private ReadOnly _toColorOle As Integer

        Public Sub New(fromColorOle As Integer, toColorOle As Integer)
            _fromColorOle = fromColorOle
            _toColorOle = toColorOle
        End Sub

        ''' <summary>
        ''' True when the add-in runs in PowerPoint, whose fills need more care.
        ''' </summary>
        Protected ReadOnly Property IsPowerPoint As Boolean
            Get
                Return Engine.IsPowerPoint
            End Get
        End Property

        Public Function ColorMustBeReplaced(colorOle As Integer) As Boolean Implements IOfficeColorReplacer.ColorMustBeReplaced
            Return colorOle = _fromColorOle
        End Function

        ''' <summary>
        ''' For objects with a Color property (fonts, borders).
        ''' </summary>
        Public Sub ApplyInColorProperty(objectWithColorProperty As Object) Implements IOfficeColorReplacer.ApplyInColorProperty
            If ColorMustBeReplaced(CInt(objectWithColorProperty.Color)) Then objectWithColorProperty.Color = _toColorOle
        End Sub

        ''' <summary>
        ''' For fill and line formats, whose ForeColor and BackColor are colour formats.
        ''' </summary>
        Public Overridable Sub ApplyInForeColorAndBackColorProperties(format As Object) Implements IOfficeColorReplacer.ApplyInForeColorAndBackColorProperties
            ApplyInObjectWithRgbProperty(format.ForeColor)
            ApplyInObjectWithRgbProperty(format.BackColor)
        End Sub

        ''' <summary>
        ''' For colour formats, whose RGB property holds the OLE colour.
        ''' </summary>
        Public Sub ApplyInObjectWithRgbProperty(colorFormat As Object) Implements IOfficeColorReplacer.ApplyInObjectWithRgbProperty
            If ColorMustBeReplaced(CInt(colorFormat.RGB)) Then colorFormat.RGB = _toColorOle
        End Sub
    End Class
End Namespace
