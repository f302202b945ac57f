''' <summary>
''' Wraps a font name as an IFontWithDescription whose short description is the name itself. Equals
''' and GetHashCode both go only by Name, compared with the = operator. Equals accepts only objects
''' of exactly the same runtime type, so a derived type never equals a FontName.
''' </summary>
Public Class FontName
    Implements LorviLin.Common.Style.IFontWithDescription

    Public Sub New(ByVal name As String)
        Me.Name = name
    End Sub

    Private Overloads Function Equals(ByVal other As FontName) As Boolean
        Return Name = other.Name
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing Then Return False
        If ReferenceEquals(Me, obj) Then Return True
        If obj.GetType IsNot Me.GetType Then Return False
        Return Equals(CType(obj, FontName))
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return Name.GetHashCode
    End Function

    Public ReadOnly Property Name As String


    Public Function GetShortFontDescription() As String Implements Common.Style.IFontDescription.GetShortFontDescription
        Return Name
    End Function
End Class
