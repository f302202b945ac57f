' Works out which supported mail client to drive, Outlook, Lotus Notes or neither, and whether
' Outlook's UseNewOutlook preference is set. GetDefaut first honours an explicit client in the
' effective settings. After that it reads the per-user Clients\Mail registry key, then the
' machine-wide key in both the native and Wow6432Node views. GetHandledClientFromRegistry maps
' each key's default value to the enum and logs failures instead of throwing them.
Imports Microsoft.Win32
Imports LorviLin.Common
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Logging
Imports LorviLin.Common.SystemInformation.VSTOKeys
Imports LorviLin.Engine.Config.AccountSettings

Namespace Tools.MailToolbox
Public Class DefaultMailClient

	<SerializedIn("Registry", Attributes.Method.Registry, "")>
	Const LotusNotes As String = "Lotus Notes"

	<SerializedIn("Registry", Attributes.Method.Registry, "")>
	Const MicrosoftOutlook As String = "Microsoft Outlook"

	Const OutlookRegistryKeys As String = "SOFTWARE\Microsoft\Office\{0}\Outlook"
	Const OutlookPreferencesRegistryKey As String = "Preferences"
	Const OutlookRegistryUseNewOutlookValue As String = "UseNewOutlook"

	''' <summary>
	''' Reads the key's default value, since the value name is empty. Only an exact match of one of
	''' the two known client names maps to a client; any other value, or an exception, gives
	''' NotHandled.
	''' </summary>
	Private Shared Function GetHandledClientFromRegistry(regpath As String) As HandledMailClients
		Try
			Dim o = Registry.GetValue(regpath, "", RegistryValueOptions.None)
			If o IsNot Nothing Then
				If CType(o, String) = MicrosoftOutlook Then
					Return HandledMailClients.OutLook
				ElseIf CType(o, String) = LotusNotes Then
					Return HandledMailClients.Lotus
				End If
			End If
		Catch ex As Exception
			Log.Fatal("Error getting mail client set in reg path: " & regpath, ex)
		End Try
		Return HandledMailClients.NotHandled
	End Function

	Friend Shared Function GetDefaut() As HandledMailClients
		' A setting naming Outlook or Lotus Notes wins outright; any other setting value falls
		' through to registry detection.
		Select Case EffectiveSettings.EffectiveSettings.Instance.DefaultMailClient
			Case MailClient.MicrosoftOutlook
				Return HandledMailClients.OutLook
			Case MailClient.LotusNotes
				Return HandledMailClients.Lotus
		End Select

		' The per-user key is checked before the machine-wide ones, so a user choice overrides the
		' machine default.
		Dim client As HandledMailClients = GetHandledClientFromRegistry("HKEY_CURRENT_USER\SOFTWARE\Clients\Mail")
		If client <> HandledMailClients.NotHandled Then
			Return client
		End If

		Dim outlookClient As HandledMailClients = GetHandledClientFromRegistry("HKEY_LOCAL_MACHINE\SOFTWARE\Clients\Mail")
		Dim outlookClientBis As HandledMailClients = GetHandledClientFromRegistry("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Clients\Mail")

		' Outlook in either machine-wide view beats Lotus in the other. For example, native view
		' Lotus with Wow6432Node Outlook returns OutLook.
		If outlookClient = HandledMailClients.OutLook OrElse outlookClientBis = HandledMailClients.OutLook Then
			Return HandledMailClients.OutLook
		End If

		If outlookClient = HandledMailClients.Lotus OrElse outlookClientBis = HandledMailClients.Lotus Then
			Return HandledMailClients.Lotus
		End If

		Return HandledMailClients.NotHandled
	End Function

	''' <summary>
	''' Returns Nothing rather than False on any failure, so callers can tell "unknown" apart from
	''' "off".
	''' </summary>
	Friend Shared Function IsNewOutlook() As Boolean?
		Try
			Dim officeVersionString As String = RegistryKeyHelper.GetVersionString(OfficeVersions.v2016)
			' Builds "HKEY_CURRENT_USER\SOFTWARE\Microsoft\Office\<version>\Outlook\Preferences"
			' from the version string looked up for Office 2016.
			Dim outlookPreferencesKey As String = System.IO.Path.Combine(System.IO.Path.Combine("HKEY_CURRENT_USER", String.Format(OutlookRegistryKeys, officeVersionString)), OutlookPreferencesRegistryKey)
			Return CBool(Registry.GetValue(outlookPreferencesKey, OutlookRegistryUseNewOutlookValue, RegistryValueOptions.None))

		Catch ex As Exception
			Return Nothing
		End Try
	End Function

End Class
End Namespace
