' Loads ClientSettings at most once, on first use, from ApplicationSettings.bin in the install
' folder, and shares that instance. LegacyClientSettings exposes its library roots and repository
' path through ILegacySettings as read-only values.
Imports LorviLin.Common.Config
Imports LorviLin.Engine.Config.AccountSettings.Settings
Imports LorviLin.Engine.LibraryV2.LibraryRoots

Namespace Config.ClientSettings
	Public Class ClientSettingsHelper

		Private Shared ReadOnly ClientSettingsFilePath As String = FileSystem.InstallFolder & "\ApplicationSettings.bin"

		''' <summary>
		''' Lazy uses its default thread-safe mode. If Load throws, that exception is cached and
		''' rethrown on every later GetInstance call.
		''' </summary>
		Private Shared ReadOnly LazyInstance As New Lazy(Of ClientSettings)(Function() ClientSettingsParser.Load(ClientSettingsFilePath))

		Public Shared Function GetInstance() As ClientSettings
			Return LazyInstance.Value
		End Function

		Public Shared Function GetClientCode() As String
			Return GetInstance().ClientCode
		End Function

	End Class

	Public Class LegacyClientSettings
		Implements ILegacySettings
		Public Property LibraryRoots As List(Of LibraryRootSettings) Implements ILegacySettings.LibraryRoots
			Get
				' Cast and ToList return a new list on each get, so edits to the result leave the
				' shared settings untouched.
				Return ClientSettingsHelper.GetInstance().DefaultLibraryLocations.Cast(Of LibraryRootSettings).ToList()
			End Get
			Set(value As List(Of LibraryRootSettings))
				' Assigning either file-backed property throws.
				Throw New NotSupportedException
			End Set
		End Property

		Public Property RepositoryPath As String Implements ILegacySettings.RepositoryPath
			Get
				Return ClientSettingsHelper.GetInstance().DefautRepository
			End Get
			Set(value As String)
				Throw New NotSupportedException
			End Set
		End Property

		''' <summary>
		''' Unlike the other two properties, this one is a plain auto-property and is not read from
		''' the client settings.
		''' </summary>
		Public Property PowerBITimeout As Integer? Implements ILegacySettings.PowerBITimeout

	End Class

End Namespace
