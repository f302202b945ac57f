' Treats a link target as present if it is an existing file, or if PathHelper classifies it as
' http or https.
Imports System.IO
Imports LorviLin.Common.Helpers

Namespace ImportExcel.Helpers
Friend Class LinkFileHelper
	Friend Shared Function FileExists(fullName As String) As Boolean
		Return File.Exists(fullName) OrElse PathHelper.IsHttpOrHttps(fullName)
	End Function
End Class
End Namespace
