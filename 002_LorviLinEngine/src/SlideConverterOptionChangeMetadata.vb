' Records one boolean option change as tracking metadata: a single "name=value" string, such as
' "Scale=True".
Imports LorviLin.Stats.Tracking
Friend Class SlideConverterOptionChangeMetadata
    Implements IMetadata
    Sub New(name As String, value As Boolean)
        Metadata = New String() {$"{name}={value}"}
    End Sub

    Public ReadOnly Property Metadata As String() Implements IMetadata.Metadata
End Class
