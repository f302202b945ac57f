' Remembers which target layout full name was last chosen for each source layout full name, stored
' as user configuration, together with the time of the last change.
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.Tools.CustomCollections

Namespace PowerPoint.SlideConverter.Tools
    <Serializable>
    <SerializedIn("User configuration")>
    Public Class DefaultLayoutConversions

#Region "Properties"

        Const MaximumNumberOfConversions = 100000
        Property LastUpdateDate As Date
        Property Map As New SerializableDictionary(Of String, String)

#End Region

#Region "Methods"
        Public Sub Update(sourceFullName As String, targetFullName As String)
            ' Once the map holds more than 100000 entries, it is emptied before the new pair is
            ' considered, so the cap restarts the map rather than evicting single entries.
            If Map.Count > MaximumNumberOfConversions Then
                Map.Clear()
                LastUpdateDate = Date.Now
            End If


            ' The timestamp moves only when the stored target actually changes, and Find returns
            ' Nothing for unknown keys.
            If Find(sourceFullName) <> targetFullName Then
                Map(sourceFullName) = targetFullName
                LastUpdateDate = Date.Now
            End If
        End Sub

        Public Function Find(key As String) As String
            If Map.ContainsKey(key) Then
                Return Map(key)
            Else
                Return Nothing
            End If
        End Function
#End Region

    End Class
End Namespace
