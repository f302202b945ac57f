Imports System.Linq
Imports System.Xml.Linq

Namespace Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization.ShapeFixer
    ''' <summary>
    ''' Gives the relationships of a serialized slide the ids they take once merged with the previous
    ''' relationships: a relationship that stands there already keeps its id there, any other takes
    ''' the next free "rIdN". Shape XML is then rewritten to those ids.
    ''' </summary>
    Public Class OpenXmlRelationsUpdater
        Private Const RelationshipsNamespace As String = "http://schemas.openxmlformats.org/officeDocument/2006/relationships"
        Private Const IdPrefix As String = "rId"

        Private ReadOnly _newIds As Dictionary(Of String, String)

        Private Sub New(newIds As Dictionary(Of String, String))
            _newIds = newIds
        End Sub

        Public Shared Function FromLists(relations As List(Of OpenXmlRelation), previousRelations As List(Of OpenXmlRelation)) As OpenXmlRelationsUpdater
            Dim lastNumber As Integer = previousRelations.Select(Function(relation) IdNumber(relation.Id)).DefaultIfEmpty(0).Max()
            Dim newIds As New Dictionary(Of String, String)
            For Each relation As OpenXmlRelation In relations
                ' Equal but for the id: same type, target and target mode.
                Dim samePrevious As OpenXmlRelation = previousRelations.FirstOrDefault(Function(previous) relation.WithNewId(previous.Id).Equals(previous))
                If samePrevious IsNot Nothing Then
                    newIds(relation.Id) = samePrevious.Id
                Else
                    lastNumber += 1
                    newIds(relation.Id) = IdPrefix & lastNumber
                End If
            Next
            Return New OpenXmlRelationsUpdater(newIds)
        End Function

        ''' <summary>Every relationship id the element's XML names (r:id, r:embed, r:link ...), each once.</summary>
        Public Shared Function FindAllRelationshipIdsIn(elementXml As String) As IEnumerable(Of String)
            Return GetRelationshipIdAttributes(XElement.Parse(elementXml)).Select(Function(attribute) attribute.Value).Distinct().ToList()
        End Function

        ''' <summary>The element's XML with each relationship id replaced by its new id; unknown ids stay.</summary>
        Public Function GetElementWithUpdatedIds(elementXml As String) As String
            Dim element As XElement = XElement.Parse(elementXml, LoadOptions.PreserveWhitespace)
            For Each attribute As XAttribute In GetRelationshipIdAttributes(element)
                Dim newId As String = Nothing
                If _newIds.TryGetValue(attribute.Value, newId) Then
                    attribute.Value = newId
                End If
            Next
            Return element.ToString(SaveOptions.DisableFormatting)
        End Function

        Private Shared Function GetRelationshipIdAttributes(element As XElement) As List(Of XAttribute)
            Return element.DescendantsAndSelf().Attributes().Where(Function(attribute) attribute.Name.NamespaceName = RelationshipsNamespace).ToList()
        End Function

        ''' <summary>N of an id "rIdN"; 0 for an id of another form.</summary>
        Private Shared Function IdNumber(id As String) As Integer
            Dim number As Integer
            If id.StartsWith(IdPrefix, StringComparison.Ordinal) AndAlso Integer.TryParse(id.Substring(IdPrefix.Length), number) Then
                Return number
            End If
            Return 0
        End Function
    End Class
End Namespace
