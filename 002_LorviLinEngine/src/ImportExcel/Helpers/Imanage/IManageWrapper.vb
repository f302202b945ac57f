' Decides whether a file path lies in one of iManage's temporary folders. The settings are read
' once, on first use, through Lazy and then reused for the rest of the process.
Imports System.Runtime.CompilerServices
Imports LorviLin.Common.Logging

Namespace ImportExcel.Helpers.Imanage
Friend Class ImanageWrapper

	Private Shared ReadOnly Settings As New Lazy(Of ImanageSettings)(Function() ImanageSettings.FromSettings())

	Private Sub New()
	End Sub

	Friend Shared Function IsPathATempImanagePath(filePath As String) As Boolean
		If Not Settings.Value.IsLorviLinConfigured Then Return False
		Log.Debug($"Checking if {filePath} is imanage", Nothing, "IsPathATempImanagePath", "F:\WorkDir\1\s\Engine\ExcelExport\Helpers\IManage\ImanageWrapper.vb", 13)
		' The match is a plain string-prefix test, so it is case-sensitive and ignores path
		' separators.
		Return Settings.Value.ImanageTemporaryFolders.Any(Function(path) filePath.StartsWith(path))
	End Function

End Class
End Namespace
