' Replaces colors in Office objects passed as Object, through a Color property, ForeColor and
' BackColor, or an RGB property. ColorMustBeReplaced tests a single OLE color value.
Namespace Tools.Office
Friend Interface IOfficeColorReplacer
    Sub ApplyInColorProperty(objectWithColorProperty As Object)
    Sub ApplyInForeColorAndBackColorProperties(format As Object)
    Sub ApplyInObjectWithRgbProperty(colorFormat As Object)
    Function ColorMustBeReplaced(colorOle As Integer) As Boolean
End Interface
End Namespace
