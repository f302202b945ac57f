' Models one relationship entry from an Open XML package's relationships part and converts it to
' and from its XML element form. From reads an element's attributes into an immutable value.
' WithNewId and WithNewTarget return changed copies, and ToXml writes the element back. TargetUrl
' rewrites package-internal targets into a path rooted differently from external ones. Equals and
' GetHashCode compare the same four fields, so instances can be used as set or dictionary keys.
Namespace Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization.ShapeFixer
    Public Class OpenXmlRelation
        Public Const RelationsTag As String = "Relationships"
        Public Const RelationTag As String = "Relationship"

        Private Const RelationsNamespace As String = "http://schemas.openxmlformats.org/package/2006/relationships"
        Private Const ExternalTargetValue As String = "External"
        Public Shared ReadOnly IdAttribute As XName = "Id"
        Public Shared ReadOnly TargetAttribute As XName = "Target"
        Private Shared ReadOnly TypeAttribute As XName = "Type"
        Private Shared ReadOnly TargetModeAttribute As XName = "TargetMode"

        Public ReadOnly Property Type As OpenXmlRelationTypes.Types
            Get
                Return OpenXmlRelationTypes.ToRelationshipType(_typeSchema)
            End Get
        End Property

        ''' <summary>
        ''' External targets are returned untouched; every other target goes through ToAbsoluteUrl.
        ''' </summary>
        Public ReadOnly Property TargetUrl As String
            Get
                If IsExternal Then
                    Return Target
                End If

                Return ToAbsoluteUrl(Target)
            End Get
        End Property

        Public ReadOnly Id As String
        Public ReadOnly Target As String
        Public ReadOnly IsExternal As Boolean
        Private ReadOnly _typeSchema As String

        Public Shared Function From(relation As XElement) As OpenXmlRelation
            ' TargetMode is optional, so the null-conditional yields Nothing when it is absent,
            ' and the comparison then gives False.
            Dim isExternal As Boolean = (relation.Attribute(TargetModeAttribute)?.Value = ExternalTargetValue)

            ' Id, Type and Target must all be present, because .Value on a missing attribute fails
            ' on Nothing.
            Return New OpenXmlRelation(relation.Attribute(IdAttribute).Value,
                                       relation.Attribute(TypeAttribute).Value,
                                       relation.Attribute(TargetAttribute).Value,
                                       isExternal
                                                         )
        End Function

        ''' <summary>
        ''' Instances are immutable, so renaming or retargeting produces a copy that keeps the other
        ''' three fields.
        ''' </summary>
        Public Function WithNewId(newId As String) As OpenXmlRelation
            Return New OpenXmlRelation(newId, _typeSchema, Target, IsExternal)
        End Function

        Public Function WithNewTarget(newTarget As String) As OpenXmlRelation
            Return New OpenXmlRelation(Id, _typeSchema, newTarget, IsExternal)
        End Function

        Friend Sub New(id As String, typeSchema As String, target As String, Optional isExternal As Boolean = False)
            Me.Id = id
            Me._typeSchema = typeSchema
            Me.Target = target
            Me.IsExternal = isExternal
        End Sub

        ''' <summary>
        ''' TargetMode is written only for external relations, so passing this output back through
        ''' From restores the same IsExternal value.
        ''' </summary>
        Public Function ToXml() As XElement
            Dim attributes As New List(Of XAttribute) From {
                New XAttribute(IdAttribute, Id),
                New XAttribute(TypeAttribute, _typeSchema),
                New XAttribute(TargetAttribute, Target)
            }

            If IsExternal Then
                attributes.Add(New XAttribute(TargetModeAttribute, ExternalTargetValue))
            End If

            Return New XElement(XName.Get(RelationTag, RelationsNamespace), attributes)
        End Function

        ''' <summary>
        ''' Leading slashes are stripped and each "../" becomes "clipboard/". For example,
        ''' "/ppt/media/a.png" becomes "ppt/media/a.png", and "../media/a.png" becomes
        ''' "clipboard/media/a.png".
        ''' </summary>
        Private Shared Function ToAbsoluteUrl(url As String) As String
            Return url.TrimStart("/"c).Replace("../", "clipboard/")
        End Function

        ''' <summary>
        ''' The element is read back through an XmlReader so that the result is its outer XML
        ''' markup.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim xmlReader = ToXml().CreateReader()
            xmlReader.MoveToContent()
            Return xmlReader.ReadOuterXml()
        End Function


        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            End If

            If ReferenceEquals(Me, obj) Then
                Return True
            End If

            ' Requires an exact runtime type match, so a derived instance never equals a base
            ' instance.
            If Not (obj.GetType() Is Me.GetType()) Then
                Return False
            End If

            Return Equals(DirectCast(obj, OpenXmlRelation))
        End Function

        Private Overloads Function Equals(other As OpenXmlRelation) As Boolean
            Return Id = other.Id AndAlso _typeSchema = other._typeSchema AndAlso Target = other.Target AndAlso IsExternal = other.IsExternal
        End Function

        ''' <summary>
        ''' Each non-null field is folded in by multiplying by 397, reducing modulo 2147483647 and
        ''' XOR-ing. The reduction keeps the Long product inside Integer range for CInt. Null fields
        ''' are skipped rather than hashed.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Dim hashCode As Integer = 0

            If Id IsNot Nothing Then
                hashCode = CInt((hashCode * 397L) Mod 2147483647L) Xor Id.GetHashCode()
            End If

            If Target IsNot Nothing Then
                hashCode = CInt((hashCode * 397L) Mod 2147483647L) Xor Target.GetHashCode()
            End If

            hashCode = CInt((hashCode * 397L) Mod 2147483647L) Xor IsExternal.GetHashCode()

            If _typeSchema IsNot Nothing Then
                hashCode = CInt((hashCode * 397L) Mod 2147483647L) Xor _typeSchema.GetHashCode()
            End If

            Return hashCode
        End Function

    End Class
End Namespace
