' Reads and writes ClientSettings as XML with XmlSerializer. Load wraps Deserialize and rejects a
' null or empty ValidationKey as corruption. Every failure is logged as fatal and rethrown as an
' ErrorMessageException that carries the customization-corrupted message and the original
' exception.
Imports System.IO
Imports System.Xml.Serialization

Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging

Namespace Config.ClientSettings
	Public Class ClientSettingsParser
		Public Shared Function Load(filePath As String) As ClientSettings
			Log.Info("Deserializing App Settings Start")

			Try
				Dim appSettings = Deserialize(filePath)
				Log.Info("App settings properly deserialized")

				' This throw is caught by the Catch below and wrapped again, so callers get it as
				' the inner exception.
				If String.IsNullOrEmpty(appSettings.ValidationKey) Then Throw New ErrorMessageException(Messages.Instance.Common.LorviLinCustomizationCorrupted)

				Return appSettings

			Catch ex As Exception
				Log.Fatal("App settings could not be loaded", ex)
				Throw New ErrorMessageException(Messages.Instance.Common.LorviLinCustomizationCorrupted, ex)

			Finally
				Log.Info("Deserializing App Settings End")
			End Try
		End Function

		Public Shared Function Deserialize(filepath As String) As ClientSettings
			Dim serializer = New XmlSerializer(GetType(ClientSettings))

			' Open a file, and load a ClientSettings from it.
			Using file = New FileStream(filepath, FileMode.Open, FileAccess.Read)
				Return DirectCast(serializer.Deserialize(file), ClientSettings)
			End Using
		End Function

		Public Shared Sub Serialize(clientSettings As ClientSettings, filepath As String)
			Dim xSer = New XmlSerializer(GetType(ClientSettings))

			' Create a file, and save the ClientSettings to it.
			Using wr = New StreamWriter(filepath)
				xSer.Serialize(wr, clientSettings)
			End Using
		End Sub

	End Class
End Namespace
