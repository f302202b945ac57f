' Attempts a download to a destination; as a Sub it returns no success flag.
Namespace LibraryV2.Storage.DistantUnits
	Friend Interface IDownloader
		Sub TryDownload(destination As String)
	End Interface
End Namespace
