Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Publish.Publisher
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent.Deserialization

Namespace LibraryV2.Storage.DistantUnits
    ''' <summary>
    ''' Handle a dummy distant storage unit in the distant server or filesystem
    ''' </summary>
    Friend Class DummyDistantStorageUnit
        Implements IDistantStorageUnit


        ''' <value>Dummy default file name (without extension)</value>
        Public Shared ReadOnly Property DummyNameWithoutExtension As String = "_dummy_"

        ''' <summary>
        ''' Dummy default file name (with extension)
        ''' </summary>
        ''' <value>
        ''' The extension is determined by parameters. In case of doubt,
        ''' it depends on PowerPoint version (2003 or superior).
        ''' </value>
        Public Shared ReadOnly Property DummyName As String
            Get
                ' Recomputed on every read, so the extension follows the current application
                ' setting rather than a value fixed at startup.
                Return DummyNameWithoutExtension & PublisherFileExtensions.GetCurrentApplicationDefaultPublisherExtension()
            End Get
        End Property

        ''' <value>Path to the dummy storage unit</value>
        Public ReadOnly Property DistantPath As StructuredPath Implements IDistantStorageUnit.DistantPath

        ''' <value>Dummy folder name</value>
        Public ReadOnly Property Name As String Implements IDistantStorageUnit.Name

        ''' <value>Dummy storage unit modification date</value>
        Public ReadOnly Property ModificationDate As DateTime Implements IDistantStorageUnit.ModificationDate

        ''' <summary>
        ''' Tells unit is dummy
        ''' </summary>
        ''' <value>Always true</value>
        Public ReadOnly Property IsDummy As Boolean Implements IDistantStorageUnit.IsDummy

        ''' <summary>
        ''' New instance
        ''' </summary>
        ''' <param name="folder">Path to the folder containing the dummy</param>
        Public Sub New(folder As StructuredPath)
            ' The distant path points at the dummy file inside the folder, not at the folder
            ' itself.
            Me.DistantPath = folder.Combine(DummyName)
            Me.Name = DummyName
            Me.IsDummy = True
            ' DateTime.MinValue is earlier than any real modification date.
            Me.ModificationDate = DateTime.MinValue
        End Sub

        Public Function ExtractCachedStorageUnit(id As Guid, cachedStorageUnitPath As String, distantFileInformation As DistantFileInformation) As ICachedStorageUnit Implements IDistantStorageUnit.ExtractCachedStorageUnit
            ' Nothing is downloaded or extracted and cachedStorageUnitPath is ignored. The unit is
            ' built only from the file information and the id.
            Return New DummyCachedStorageUnit(distantFileInformation, id)
        End Function

    End Class
End Namespace
