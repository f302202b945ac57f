' A JSON-serializable record of a distant file's path, modification date and library root path. It
' is rebuilt through its Json constructor and can also be built from a live distant storage unit.
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Serialization
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits

Namespace LibraryV2.Storage.LocalCache
    <Serializable, SerializedIn(NameOf(LocalCacheMapSerializer), Method.Json, "")>
    Public Class DistantFileInformation
        <JsonIgnore>
        Private Const OldDummyToken = "*dummy*"

        ''' <summary>
        ''' Kept out of JSON; only its string form, DistantPath, is written, and it is read back
        ''' through the constructor's distantPath argument.
        ''' </summary>
        <JsonIgnore>
        Public StructuredPath As StructuredPath
        Public ReadOnly Property DistantPath As String
            Get
                Return StructuredPath.PathAsString
            End Get
        End Property
        Public ModificationDate As DateTime
        Public LibraryRootUnexpandedPath As String

        <JsonConstructor>
        Public Sub New(distantPath As String, modificationDate As DateTime, libraryRootUnexpandedPath As String)
            ' Paths saved with the old dummy token are rewritten to the current dummy name before
            ' parsing, so older serialized data still resolves to dummy units.
            StructuredPath = If(distantPath.Contains(OldDummyToken),
                                distantPath.Replace(OldDummyToken, DummyDistantStorageUnit.DummyNameWithoutExtension),
                                distantPath).ToStructuredPath()
            Me.ModificationDate = modificationDate
            Me.LibraryRootUnexpandedPath = libraryRootUnexpandedPath
        End Sub

        Public Sub New(distantStorageUnit As IDistantStorageUnit, libraryRoot As ILibraryRoot)
            ' A null library root leaves LibraryRootUnexpandedPath as Nothing.
            Me.New(distantStorageUnit.DistantPath.PathAsString, distantStorageUnit.ModificationDate, libraryRoot?.UnexpandedPath)
        End Sub
    End Class
End Namespace
