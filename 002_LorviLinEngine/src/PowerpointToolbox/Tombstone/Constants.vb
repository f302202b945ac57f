Namespace PowerpointToolbox.Tombstone
    Public NotInheritable Class Constants
        ''' <summary>
        ''' The configuration file kept beside a tombstone database, in its library folder and in
        ''' its local copy.
        ''' </summary>
        Public Const TombstoneDBConfigFilename As String = "TombstoneDBConfig.json"
    End Class
End Namespace
