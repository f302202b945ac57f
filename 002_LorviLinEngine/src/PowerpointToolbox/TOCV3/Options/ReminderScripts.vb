' Holds a string-to-string dictionary of reminder scripts and a migration version string, both
' stored as XML in the presentation tags. XmlSerializer cannot handle a Dictionary, so the
' dictionary is marked XmlIgnore and the serializer reads and writes a DictionaryEntry array
' property instead. On save that property's getter copies the dictionary into a new array. On load
' its setter clears the dictionary and refills it from the array, so the dictionary and the array
' never need to be kept in step by hand.
Imports System.Xml.Serialization
Imports LorviLin.Common.Attributes

Namespace PowerpointToolbox.TOCV3.Options


    <Serializable()>
    <SerializedIn("TocContentOptions", Method.XmlInsidePpPres, "Stored in the Presentation Tags")>
    Public Class ReminderScripts

        Private _ReminderScriptList As New Dictionary(Of String, String)
        <XmlIgnore()>
        Public Property ReminderScriptList() As Dictionary(Of String, String)
            Get
                Return _ReminderScriptList
            End Get
            Set(value As Dictionary(Of String, String))
                _ReminderScriptList = value
            End Set
        End Property

        <XmlArray("ReminderScriptList")>
        <XmlArrayItem("ReminderScript", GetType(DictionaryEntry))>
        Public Property _XMLOnlyReminderScriptList() As DictionaryEntry()
            Get
                ' An empty dictionary yields Nothing rather than a zero-length array, so no
                ' ReminderScriptList element is written at all.
                If ReminderScriptList.Count = 0 Then Return Nothing
                Dim de(ReminderScriptList.Count - 1) As DictionaryEntry
                Dim i As Integer = 0
                For Each kvp As KeyValuePair(Of String, String) In ReminderScriptList
                    Dim v As DictionaryEntry = New DictionaryEntry With {
                        .Key = kvp.Key,
                        .Value = kvp.Value
                    }
                    de.SetValue(v, i)
                    i += 1
                Next
                Return de
            End Get
            Set(value As DictionaryEntry())
                ' Loaded entries replace any existing ones. A duplicate key in the incoming array
                ' makes Dictionary.Add throw.
                ReminderScriptList.Clear()
                For i = 0 To value.Length - 1
                    ' DictionaryEntry holds Object values, so CStr converts the key and the script
                    ' back to String.
                    ReminderScriptList.Add(CStr(value(i).Key), CStr(value(i).Value))
                Next
            End Set
        End Property

        Public Property MigrationVersion As String
    End Class

End Namespace
