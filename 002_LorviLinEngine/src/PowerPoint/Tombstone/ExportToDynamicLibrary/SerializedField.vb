Imports LorviLin.Common.Attributes
Imports LorviLin.ContentRepository.FilteringModel

Namespace PowerPoint.Tombstone.ExportToDynamicLibrary
<Serializable>
<LegacyAttribute>
<SerializedIn("Converter", Method.Export, "In a CSV file for export")>
Friend Class SerializedField

    ''' <summary>
    ''' Name and FriendlyName both take the friendly name, so the schema carries the display name
    ''' twice. Type is stored as the enum member name, e.g. FieldType.Text gives "Text".
    ''' </summary>
    Public Sub New(friendlyName As String,
                   isFilterable As Boolean,
                   isRequired As Boolean,
                   isEditable As Boolean,
                   type As FieldType,
                   orderIndex As Integer)
        _Name = friendlyName
        _FriendlyName = friendlyName
        _IsFilterable = isFilterable
        _IsRequired = isRequired
        _IsEditable = isEditable
        _Type = type.ToString()
        _OrderIndex = orderIndex
    End Sub

    ''' <summary>
    ''' The field's own Name is not used.
    ''' </summary>
    Public Sub New(field As IField, orderIndex As Integer)
        Me.New(field.FriendlyName, field.IsFilterable, field.IsRequired, field.IsEditable, field.Type, orderIndex)
    End Sub

    Public ReadOnly Property Name As String

    Public ReadOnly Property FriendlyName As String

    Public ReadOnly Property IsFilterable As Boolean

    Public ReadOnly Property IsRequired As Boolean

    Public ReadOnly Property IsEditable As Boolean

    Public ReadOnly Property Type As String

    Public ReadOnly Property OrderIndex As Integer

End Class
End Namespace
