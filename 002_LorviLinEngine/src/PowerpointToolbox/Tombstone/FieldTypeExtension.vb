' Maps the FieldType enum to strings for export and for the user interface, and decides which
' types are offered in lists. GetFieldTypesWithUiNames chains the other members: it enumerates
' every enum value, drops those in HiddenTypes through IsDisplayable, and labels the rest with
' ToUIString.
Imports LorviLin.ContentRepository.FilteringModel
Imports LorviLin.Common.Language
Namespace PowerpointToolbox.Tombstone
Public Module FieldTypeExtension
    ''' <summary>
    ''' Types kept out of lists; IsDisplayable returns False for exactly these three values.
    ''' </summary>
    Private ReadOnly HiddenTypes As New HashSet(Of FieldType) From {
        FieldType.ConstrainedTextList,
        FieldType.Unsupported,
        FieldType.Id}

    <System.Runtime.CompilerServices.Extension()>
    Public Function ToExportedString(value As FieldType) As String
        ' For a defined member, the "G" format gives its name, such as "ImagePath", rather than
        ' its numeric value.
        Return value.ToString("G")
    End Function

    ''' <summary>
    ''' Define which types of property we want to display in lists
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function IsDisplayable(fieldType As FieldType) As Boolean
        Return Not HiddenTypes.Contains(fieldType)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ToUIString(value As FieldType) As String
        ' Only the six cases below have labels; hidden types and any other value throw
        ' InvalidEnumArgumentException, which carries the numeric value.
        Select Case value
            Case FieldType.Text
                Return Messages.PowerPoint.Tombstone.FieldType.Text
            Case FieldType.Date
                Return Messages.PowerPoint.Tombstone.FieldType.Date
            Case FieldType.Boolean
                Return Messages.PowerPoint.Tombstone.FieldType.Boolean
            Case FieldType.Double
                Return Messages.PowerPoint.Tombstone.FieldType.Double
            Case FieldType.ConstrainedText
                Return Messages.PowerPoint.Tombstone.FieldType.ConstrainedText
            Case FieldType.ImagePath
                Return Messages.PowerPoint.Tombstone.FieldType.Image
            Case Else
                Throw New ComponentModel.InvalidEnumArgumentException(NameOf(value), CInt(value), GetType(FieldType))
        End Select
    End Function

    Public Function GetFieldTypesWithUiNames() As IEnumerable(Of KeyValuePair(Of FieldType, String))
        ' The query is lazy, so nothing is read or labelled until the caller enumerates it. A
        ' displayable value with no ToUIString case therefore throws at that point.
        Return [Enum].GetValues(GetType(FieldType)).Cast(Of FieldType) _
                                                   .Where(Function(p) IsDisplayable(p)) _
                                                   .Select(Function(p) New KeyValuePair(Of FieldType, String)(p, ToUIString(p)))
    End Function
End Module
End Namespace
