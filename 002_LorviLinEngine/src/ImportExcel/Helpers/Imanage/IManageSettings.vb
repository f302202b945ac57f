Imports Microsoft.Win32
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Config

Namespace ImportExcel.Helpers.Imanage
	''' <summary>
	''' Decides once, from account settings and the registry, whether cached document paths are
	''' recognised, and which local folders count as that cache.
	''' </summary>
	Public Class ImanageSettings

		Private Const NrlCommandKey As String = "Nrl\Shell\open\Command"

		Private Const EchoFolderKey As String = "Software\Interwoven\WorkSite\8.0\Common\General\Echo"
		Private Const EchoFolderKeyName As String = "ECHO_DIRECTORY"

		Private Const PortableFolderKey As String = "Software\Interwoven\WorkSite\8.0\Common\General\Portable"
		Private Const PortableFolderKeyName As String = "PORTABLE_DIRECTORY"

		Public ReadOnly IsLorviLinConfigured As Boolean
		Public ReadOnly ImanageTemporaryFolders As List(Of String)

		''' <summary>
		''' Private, so instances come only from FromSettings.
		''' </summary>
		Private Sub New(manageInstalledAndLorviLinConfigured As Boolean,
						temporaryFolders As List(Of String))
			ImanageTemporaryFolders = temporaryFolders
			IsLorviLinConfigured = manageInstalledAndLorviLinConfigured
		End Sub

		''' <summary>
		''' Returns a disabled instance with an empty folder list when no server is set in account
		''' settings or no NRL handler is registered. Callers can then read the list without a null
		''' check.
		''' </summary>
		Public Shared Function FromSettings() As ImanageSettings
			Dim imanageServer = AccountSettings.EffectiveSettings.EffectiveSettings.Instance.IManageServerName
			Log.Info("Check Imanage Configuration", Nothing, "FromSettings", "F:\WorkDir\1\s\Engine\ExcelExport\Helpers\IManage\IManageSettings.vb", 25)
			If String.IsNullOrEmpty(imanageServer) Then
				Log.Info("Imanage not configured in LorviLin", Nothing, "FromSettings", "F:\WorkDir\1\s\Engine\ExcelExport\Helpers\IManage\IManageSettings.vb", 27)
				Return New ImanageSettings(False, New List(Of String))
			End If

			' The NRL handler is needed because reopening launches a generated .nrl file through
			' its shell association.
			Dim nrlCommand As String = GetNrlCommand()
			If String.IsNullOrEmpty(nrlCommand) Then
				Log.Info("IManage not configured on machine.", Nothing, "FromSettings", "F:\WorkDir\1\s\Engine\ExcelExport\Helpers\IManage\IManageSettings.vb", 33)
				Return New ImanageSettings(False, New List(Of String))
			End If

			' note that if Nrl_Command is empty, the whole feature is purely disabled
			' only temp path, server and nrlCommand will be used
			Dim temporaryFolders = BuildTemporaryPaths()
			Log.Info($"IManage configured on machine. base path: Server {imanageServer}, nrl command: {nrlCommand}, temporary path: {String.Join(", ", temporaryFolders)}", Nothing, "FromSettings", "F:\WorkDir\1\s\Engine\ExcelExport\Helpers\IManage\IManageSettings.vb", 38)
			Return New ImanageSettings(True, temporaryFolders)
		End Function

		''' <summary>
		''' Builds the folders a workbook path is matched against. The first entry is always
		''' present; the other two are added only when their registry values are non-empty.
		''' </summary>
		Private Shared Function BuildTemporaryPaths() As List(Of String)
			Dim temporaryFolders = New List(Of String)
			' iManage 8.x and previous use Echo, iManage 9.x doesn't have it anymore, and use Special Data Folder
			' iManage doesn't offer a way to get the local drive via registry or API
			' so we target user data folder as default imanage location
			temporaryFolders.Add(IO.Path.Combine(New String() {Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\iManage\Work\Recent"}))
			' fetch the temporary dir used by imanage 8.x and previous
			' but it seems that separate User have different Echo
			Using basekey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Default)
				Dim path = GetPathFromKey(basekey, EchoFolderKey, EchoFolderKeyName)
				If Not String.IsNullOrEmpty(path) Then
					temporaryFolders.Add(path)
				End If
				path = GetPathFromKey(basekey, PortableFolderKey, PortableFolderKeyName)
				If Not String.IsNullOrEmpty(path) Then
					temporaryFolders.Add(path)
				End If
			End Using
			Return temporaryFolders
		End Function

		''' <summary>
		''' Returns an empty string when the subkey is missing. A value stored as a non-string type
		''' makes DirectCast throw.
		''' </summary>
		Private Shared Function GetPathFromKey(root As RegistryKey, keyPath As String, keyName As String) As String
			Dim key = root.OpenSubKey(keyPath)
			Return If(key Is Nothing, String.Empty, DirectCast(key.GetValue(keyName, String.Empty), String))
		End Function

		Private Shared Function GetNrlCommand() As String
			' Reads the default value of the NRL command key under HKEY_CLASSES_ROOT.
			Using basekey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, RegistryView.Default)
				Dim key = basekey.OpenSubKey(NrlCommandKey)
				Return If(key Is Nothing, String.Empty, DirectCast(key.GetValue("", String.Empty), String))
			End Using
		End Function

	End Class
End Namespace
