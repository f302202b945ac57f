' Describes one available update as returned by the update service. Newtonsoft builds it through
' the JsonConstructor, which wraps the URL in a WebFile and delegates to the IFile constructor.
' That constructor parses the version string and stores the channel and restriction data.
' UpdateFilePathOrUrl reads back the file's FullName, so it needs a non-null UpdateFile.
Imports Newtonsoft.Json
Imports LorviLin.Common.FileOrFolder

Namespace Tools.AutoUpdate.WebUpdate

    Public Class WebUpdate
        Implements IUpdate

        Private Const DeactivatedVersion As String = "0.0.0.0"

        Public ReadOnly Property Version As System.Version Implements IUpdate.Version

        Public ReadOnly Property UpdateFilePathOrUrl As String
            Get
                Return UpdateFile.FullName
            End Get
        End Property

        <JsonIgnore>
        Public ReadOnly Property UpdateFile As IFile Implements IUpdate.UpdateFile

        Public ReadOnly Property Status As UpdateChannel

        Public ReadOnly Property RestrictionInformations As UpdateRestrictionInformations

        <JsonConstructor()>
        Public Sub New(version As String,
                       url As String,
                       status As UpdateChannel,
                       restrictionInformations As UpdateRestrictionInformations)
            Me.New(version, New WebFile(url), status, restrictionInformations)
        End Sub

        Public Sub New(version As String,
                       updateFile As IFile,
                       status As UpdateChannel,
                       restrictionInformations As UpdateRestrictionInformations)
            ' A Nothing version falls back to DeactivatedVersion instead of letting System.Version
            ' throw; a malformed string still throws, which TryDeserialize catches.
            Me.Version = New System.Version(If(version, DeactivatedVersion))
            Me.UpdateFile = updateFile
            Me.Status = status
            Me.RestrictionInformations = restrictionInformations
        End Sub

    End Class
End Namespace
