' Publishes whatever is currently selected in the active Word window as a range storage unit. The
' work is handed to the inherited selected-range publish, and this class only binds the IPublisher
' members to the base behaviour.
#Region " Imports "

Imports Microsoft.Office.Interop
Imports LorviLin.Engine.LibraryV2.Publish.Publisher
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits

#End Region

Namespace LibraryV2.Publish.WordPublisher.Range
    Friend Class RangePublisher
        Inherits WordPublisher
        Implements IPublisher

        Public Sub New(fileNameWithoutExtension As String, publishDirectoryPath As Common.Helpers.StructuredPath)
            MyBase.New(fileNameWithoutExtension, publishDirectoryPath)
        End Sub

        ''' <summary>
        ''' Shadows lets this class bind the base check to the interface without altering it; the
        ''' result is passed through unchanged.
        ''' </summary>
        Public Shadows Function IsOverrideUnNecessaryOrAuthorizedByUser() As Boolean Implements IPublisher.IsOverrideUnNecessaryOrAuthorizedByUser
            Return MyBase.IsOverrideUnNecessaryOrAuthorizedByUser()
        End Function

        ''' <summary>
        ''' The selection is read when the call is made, so whatever is selected at that moment is
        ''' what gets published.
        ''' </summary>
        Public Async Function PublishAsync() As Task(Of IDistantStorageUnit) Implements IPublisher.PublishAsync
            Dim application As MsWord.Application = Engine.Word.Application
            Dim wordWindow As MsWord.Window = application.ActiveWindow
            Dim selection As MsWord.Selection = wordWindow.Selection

            Dim rangeStorageUnit As IDistantStorageUnit = Await PublishSelectedRangeAsync(selection)

            Return rangeStorageUnit
        End Function

    End Class
End Namespace
