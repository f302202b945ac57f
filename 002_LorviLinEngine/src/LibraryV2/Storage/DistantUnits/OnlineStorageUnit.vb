Imports LorviLin.Common.Extensions
Imports LorviLin.Common.OnlineFileStorage

Namespace LibraryV2.Storage.DistantUnits
    ''' <summary>
    ''' Distant handler for online-located distant unit
    ''' </summary>
    ''' <seelike cref="FileSystemStorageUnit" />
	Friend Class OnlineStorageUnit
		Inherits DistantStorageUnit

		''' <summary>
		''' New instance online
		''' </summary>
		''' <param name="fileWrapper">File wrapper</param>
		''' <remarks>Online content files should be stored in an already zipped document.</remarks>
		Public Sub New(fileWrapper As IOnlineFileWrapper)
			' Unlike the filesystem unit, the wrapper's name is used as is, with no extension
			' stripped.
			MyBase.New(New DistantStorageUnitExtractor(New OnlineFileDownloader(fileWrapper)),
					   fileWrapper.Name,
					   fileWrapper.Path.ToStructuredPath(),
					   False,
					   fileWrapper.ModificationDate)
		End Sub

	End Class
End Namespace
