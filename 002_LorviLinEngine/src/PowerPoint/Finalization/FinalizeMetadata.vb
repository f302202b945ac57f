' Turns a FinalizeOptions instance into one line of metadata text. It reads every public property
' through reflection and writes each as "Name: Value", except ShouldSendMail, whose value is never
' written.
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.Finalization
    Public Class FinalizeMetadata
        Implements IMetadata

        Public ReadOnly Property Metadata As String() Implements IMetadata.Metadata

        Public Sub New(finalizeOptions As FinalizeOptions)
            Dim properties = finalizeOptions.GetType().GetProperties()
            Dim metadataElements = properties.Select(Function(propertyInfo)
                                                         If propertyInfo.Name = "ShouldSendMail" Then
                                                             Return Nothing
                                                         End If

                                                         Return $"{propertyInfo.Name}: {propertyInfo.GetValue(finalizeOptions)}"
                                                     End Function)

            ' The name-value pairs are joined with " - " into a single string, so Metadata always
            ' has exactly one element, e.g. "ShouldUpdate: True - ShouldRemoveCrossRef: False -
            ' ...".
            Me.Metadata = {String.Join(" - ", metadataElements)}
        End Sub
    End Class
End Namespace
