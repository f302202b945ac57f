' Holds install-wide client settings: validation key, client code, default repository and default
' library locations. DefaultLibraryLocations is initialized to an empty list on construction.
Imports System.ComponentModel

Imports LorviLin.Common.Attributes

Namespace Config.ClientSettings
	<Serializable>
	<SerializedIn("Application.bin")>
	Public Class ClientSettings

		<Browsable(False)>
		Public Property ValidationKey As String

		<[ReadOnly](True)>
		Public Property ClientCode As String

		<Browsable(False)>
		Public Property DefautRepository As String

		<Browsable(False)>
		Public Property DefaultLibraryLocations As List(Of LibraryV2.LibraryRoots.LibraryRootSettings) = New List(Of LibraryV2.LibraryRoots.LibraryRootSettings)

	End Class

End Namespace
