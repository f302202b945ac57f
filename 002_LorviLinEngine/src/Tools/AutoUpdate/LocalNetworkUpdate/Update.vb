' Represents an update archive found in a folder, together with the version and certificate
' thumbprint read from its file name. TryToCreateFrom is the normal entry point. It returns an
' Update only when AutoupdateFileNameValidator accepts the name.
Imports LorviLin.Common.FileOrFolder

Namespace Tools.AutoUpdate.LocalNetworkUpdate

	Public Class Update
		Implements IUpdate

		Public ReadOnly Property UpdateFile As IFile Implements IUpdate.UpdateFile
		Public ReadOnly Property Version As Version Implements IUpdate.Version
		Public ReadOnly Property Thumbprint As String

		Public ReadOnly Property UpdateFilePathOrUrl As String
			Get
				Return UpdateFile.FullName
			End Get
		End Property

		Friend Sub New(filePath As IFile, version As String, thumbprint As String)
			Me.UpdateFile = filePath
			Me.Version = New Version(version)
			' When the name carries no thumbprint, a fixed default thumbprint is used instead, so
			' Thumbprint is never empty.
			If(String.IsNullOrEmpty(thumbprint)) Then
				Me.Thumbprint = "AF9AD9F32C3FE0227E0DDFBFD36E7C7F5AAF321A"
			Else
				Me.Thumbprint = thumbprint
			End If
		End Sub

		Public Shared Function TryToCreateFrom([file] As IFile) As Update
			Dim fileNameWithOutExtension = IO.Path.GetFileNameWithoutExtension([file].Name)
			Dim fileInfo = AutoupdateFileNameValidator.Validate(fileNameWithOutExtension)

			' Item1 reports whether the name is valid. Item2 is the version string and Item3 the
			' thumbprint.
			If (fileInfo.Item1 = False) Then
				Return Nothing
			End If

			Return New Update([file], fileInfo.Item2, fileInfo.Item3)
		End Function
	End Class
End Namespace
