' Wraps arbitrary JSON content as a library stored item that has no thumbnail and an empty tag
' set. The content is held only in memory: the property is excluded from JSON serialization, so an
' instance rebuilt from JSON through the parameterless constructor has no content.
Imports System.Reflection
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Storage.JsonFile
<Obfuscation(Exclude:=True, Feature:="default")>
<SerializedInAttribute("StoredContentDeserializer", Method.Factory, "Library cache")>
Public Class StoredJsonFile
        Inherits StoredItem
    Implements IStoredJsonFile

    Public Sub New()
        MyBase.New()
    End Sub

        Public Sub New(id As String, name As String, text As String, lastEditor As String, lastModificationDate As Date, jsonFileContent As Object)
            MyBase.New(id, name, text, lastEditor, lastModificationDate, Nothing, Nothing, New Tags(New Tag() {}))
            ' Writes the backing field directly, because the read-only auto property has no setter
            ' and can only be filled here.
            Me._JsonFileContent = jsonFileContent
        End Sub

        Public Overrides ReadOnly Property TrackingActionForInsert As LorviLinActions
            Get
                ' Returns Nothing instead of a named action, unlike the other stored item types.
                Return Nothing
            End Get
        End Property

        <Newtonsoft.Json.JsonIgnore>
        Public ReadOnly Property JsonFileContent As Object Implements IStoredJsonFile.JsonFileContent
    End Class
End Namespace
