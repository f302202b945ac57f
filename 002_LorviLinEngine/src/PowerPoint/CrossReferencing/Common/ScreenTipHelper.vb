Namespace PowerPoint.CrossReferencing.Common
    ''' <summary>
    ''' A cross-reference keeps its target's Guid and its format in the hyperlink's ScreenTip:
    ''' "CrossReference|guid|format type|custom formula". Any other ScreenTip is not a
    ''' cross-reference one.
    ''' </summary>
    Public NotInheritable Class ScreenTipHelper
        Private Const Marker As String = "CrossReference"
        Private Const Separator As Char = "|"c

        Private Sub New()
        End Sub

        Public Shared Function Create(guid As Guid, format As CrossReferenceFormat) As String
            Return String.Join(Separator, Marker, guid.ToString("D"), format.Type.ToString(), format.CustomFormula)
        End Function

        Public Shared Function IsCrossReferenceScreenTip(screenTip As String) As Boolean
            If screenTip Is Nothing Then Return False
            Dim parts = screenTip.Split({Separator}, 4)
            Return parts.Length = 4 AndAlso parts(0) = Marker AndAlso Guid.TryParse(parts(1), Nothing) AndAlso [Enum].IsDefined(GetType(CrossReferenceFormatType), parts(2))
        End Function

        Public Shared Function GetGuid(screenTip As String) As Guid
            Return Guid.Parse(Split(screenTip)(1))
        End Function

        Public Shared Function ReplaceGuid(screenTip As String, guid As Guid) As String
            Return Create(guid, GetFormat(screenTip))
        End Function

        Public Shared Function GetFormat(screenTip As String) As CrossReferenceFormat
            Dim parts = Split(screenTip)
            Return New CrossReferenceFormat With {
                .Type = DirectCast([Enum].Parse(GetType(CrossReferenceFormatType), parts(2)), CrossReferenceFormatType),
                .CustomFormula = parts(3)}
        End Function

        Public Shared Function ReplaceFormat(screenTip As String, format As CrossReferenceFormat) As String
            Return Create(GetGuid(screenTip), format)
        End Function

        Private Shared Function Split(screenTip As String) As String()
            If Not IsCrossReferenceScreenTip(screenTip) Then Throw New ArgumentException($"'{screenTip}' is not a cross-reference ScreenTip.", NameOf(screenTip))
            Return screenTip.Split({Separator}, 4)
        End Function
    End Class
End Namespace
