' A named tag with value equality on its name: tags of exactly the same runtime type with
' ordinally equal names are equal and give equal hash codes, so they behave consistently as keys
' in dictionaries and sets. Any string converts implicitly into a tag.
Namespace LibraryV2.Storage.StoredContent
Public Class Tag
    Public Sub New(name As String)
        Me.Name = name
    End Sub

    Public Overrides Function ToString() As String
        Return Name
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If Object.ReferenceEquals(Nothing, obj) Then
            Return False
        End If
        If Object.ReferenceEquals(Me, obj) Then
            Return True
        End If
        ' Requires the exact same runtime type, so an instance of a class derived from Tag never
        ' equals a plain Tag.
        If obj.GetType IsNot Me.GetType() Then
            Return False
        End If
        Dim otherTag = CType(obj, Tag)
        ' The shared String.Equals compares ordinally and case-sensitively, and treats two Nothing
        ' names as equal.
        Return String.Equals(Me.Name, otherTag.Name)
    End Function

    Public Overrides Function GetHashCode() As Integer
        If Me.Name Is Nothing Then
            ' Returns 0 for a Nothing name, matching Equals, which treats two Nothing names as
            ' equal.
            Return 0
        End If
        Return Name.GetHashCode()
    End Function

    ''' <summary>
    ''' Lets a string be passed wherever a Tag is expected; a Nothing string yields a Tag whose Name
    ''' is Nothing rather than a Nothing Tag.
    ''' </summary>
    Public Shared Widening Operator CType(name As String) As Tag
        Return New Tag(name)
    End Operator

    Public Property Name As String

End Class
End Namespace
