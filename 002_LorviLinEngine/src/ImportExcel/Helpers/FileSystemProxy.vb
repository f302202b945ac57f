' Turns workbook paths that lie inside an iManage temporary folder into display names and into
' information for reopening the document. Each method first asks ImanageWrapper whether the path
' is such a temporary path. If it is not, the ordinary path or name is returned unchanged. For a
' temporary path, the caption of the workbook's first window is parsed by IManageDocument into the
' document number, version and name.
Imports System.IO
Imports LorviLin.Common.Config
Imports LorviLin.Engine.ImportExcel.Helpers.Imanage

Namespace ImportExcel.Helpers
Friend Class FileSystemProxy

	Public Shared Function GetAdditionalInfoToReopenIfNeeded(wb As Global.Microsoft.Office.Interop.Excel.Workbook) As String
		If ImanageWrapper.IsPathATempImanagePath(wb.FullName) Then
			' The raw caption is kept so that BuildFriendlyPath or TryToOpenFile can rebuild the
			' document later; an empty string marks an ordinary file.
			Return CStr(wb.Windows(1).Caption)
		End If
		Return ""
	End Function

	Public Shared Function GetFriendlyFullPath(wb As Global.Microsoft.Office.Interop.Excel.Workbook) As String
		Dim fullPath As String = wb.FullName
		If ImanageWrapper.IsPathATempImanagePath(fullPath) Then
			Dim imanage = New IManageDocument(CStr(wb.Windows(1).Caption))
			Return imanage.FriendlyName
		End If
		Return fullPath

	End Function

	Public Shared Function GetFriendlyName(wb As Global.Microsoft.Office.Interop.Excel.Workbook) As String
		Dim fullPath = wb.FullName
		If ImanageWrapper.IsPathATempImanagePath(fullPath) Then
			Dim imanage = New IManageDocument(CStr(wb.Windows(1).Caption))
			Return imanage.FriendlyName
		End If
		Return wb.Name
	End Function

	Public Shared Function BuildFriendlyPath(caption As String, path As String) As String
		' Without a caption there is nothing to parse, so the raw path is returned even when it is
		' a temporary path.
		If String.IsNullOrEmpty(caption) Then Return path
		If Not ImanageWrapper.IsPathATempImanagePath(path) Then Return path

		Dim imanage = New IManageDocument(caption)
		Return imanage.FriendlyName
	End Function

	Public Shared Function TryToOpenFile(filePath As String, lastCaption As String) As Boolean
		If Not ImanageWrapper.IsPathATempImanagePath(filePath) Then Return False
		Dim file = FileSystem.CreateTempFileInfo(".nrl", False)
		Dim imanage = New IManageDocument(lastCaption)
		imanage.CreateNrlFile(file.FullName)
		' Starting the .nrl file hands the opening to the program registered for that extension.
		' True therefore means the open was forwarded, not that the workbook is now open.
		Process.Start(file.FullName)
		Return True
	End Function

End Class
End Namespace
