' Publish target that creates distant units, uploads IArchiveFiller content, handles publish
' exceptions and checks override authorization.
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits

Namespace LibraryV2.Publish.Publisher
	Public Interface IPublishableFileLocation

		Function CreateDistantStorageUnit() As IDistantStorageUnit
		Sub HandlePublishException(ex As Exception)
		Sub Upload(archiveFiller As IArchiveFiller)
		Function IsOverrideUnNecessaryOrAuthorizedByUser() As Boolean
	End Interface
End Namespace
