Namespace Tools.Office
    ''' <summary>
    ''' Replaces one OLE colour by another in Office colour objects, reached late-bound so that the
    ''' formats of every Office application can be passed.
    ''' </summary>
    Friend Class OfficeColorReplacer
        Implements IOfficeColorReplacer

        Private ReadOnly _fromColorOle As Integer
        Private ReadOnly _toColorOle As Integer

        Public Sub New(fromColorOle As Integer, toColorOle As Integer)
            _fromColorOle = fromColorOle
            _toColorOle = toColorOle
        End Sub

        Protected ReadOnly Property IsPowerPoint As Boolean
            Get
                Return Engine.IsPowerPoint
            End Get
        End Property

        Public Function ColorMustBeReplaced(colorOle As Integer) As Boolean Implements IOfficeColorReplacer.ColorMustBeReplaced
            Return colorOle = _fromColorOle
        End Function

        ''' <summary>For objects with a Color property (an OLE colour).</summary>
        Public Sub ApplyInColorProperty(objectWithColorProperty As Object) Implements IOfficeColorReplacer.ApplyInColorProperty
            If ColorMustBeReplaced(CInt(objectWithColorProperty.Color)) Then
                objectWithColorProperty.Color = _toColorOle
            End If
        End Sub

        ''' <summary>For fills and lines: their ForeColor and BackColor.</summary>
        Public Overridable Sub ApplyInForeColorAndBackColorProperties(format As Object) Implements IOfficeColorReplacer.ApplyInForeColorAndBackColorProperties
            ApplyInObjectWithRgbProperty(format.ForeColor)
            ApplyInObjectWithRgbProperty(format.BackColor)
        End Sub

        ''' <summary>For ColorFormat objects, whose colour is their RGB property.</summary>
        Public Sub ApplyInObjectWithRgbProperty(colorFormat As Object) Implements IOfficeColorReplacer.ApplyInObjectWithRgbProperty
            If ColorMustBeReplaced(CInt(colorFormat.RGB)) Then
                colorFormat.RGB = _toColorOle
            End If
        End Sub
    End Class
End Namespace
