' Plain red, green and blue value with a separate transparency flag. It is serialized with the
' effective settings and converts to and from the OLE integer color form.
Imports LorviLin.Common.Attributes
Namespace ImportExcel.Recolor
<Serializable, SerializedIn("EffectiveSettings", Method.Json)>
Public Structure RGBColor
    ''' <summary>
    ''' The Integer arguments are stored in Byte properties, so meaningful channel values lie in 0
    ''' to 255.
    ''' </summary>
    Public Sub New(r As Integer, g As Integer, b As Integer, Optional transparent As Boolean = False)
        Me.R = r
        Me.G = g
        Me.B = b
        Me.Transparent = transparent
    End Sub

    ''' <summary>
    ''' OLE colors hold no transparency, so the caller supplies the flag. The alpha of the converted
    ''' Color is dropped.
    ''' </summary>
    Public Shared Function FromOle(oleColor As Integer, transparent As Boolean) As RGBColor
        Dim systemColor = System.Drawing.ColorTranslator.FromOle(oleColor)
        Dim color As New RGBColor(systemColor.R, systemColor.G, systemColor.B, transparent)
        Return color
    End Function

    ''' <summary>
    ''' Transparent is ignored here: a transparent color converts to the OLE value of its RGB
    ''' channels.
    ''' </summary>
    Public Function ToOle() As Integer
        Dim systemColor As System.Drawing.Color = System.Drawing.Color.FromArgb(Me.R, Me.G, Me.B)
        Return System.Drawing.ColorTranslator.ToOle(systemColor)
    End Function

    Public Overrides Function ToString() As String
        Return String.Format("RGB Color ({0},{1},{2}); transparency:{3}", Me.R, Me.G, Me.B, Me.Transparent)
    End Function

    Public Property R As Byte
    Public Property G As Byte
    Public Property B As Byte
    Public Property Transparent As Boolean
End Structure
End Namespace
