Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck.ViewModels
    ''' <summary>
    ''' What the publish and replace windows show of the destination: their title, and the names of
    ''' the other collections already in the target folder.
    ''' </summary>
    Public Class ContentParentInformationViewModel
        Public Sub New(parentName As String, currentStorageUnitNamesInFolder As List(Of String))
            Me.ParentName = parentName
            Me.CurrentStorageUnitNamesInFolder = currentStorageUnitNamesInFolder
        End Sub

        Public ReadOnly Property ParentName As String
        Public ReadOnly Property CurrentStorageUnitNamesInFolder As List(Of String)
    End Class
End Namespace
