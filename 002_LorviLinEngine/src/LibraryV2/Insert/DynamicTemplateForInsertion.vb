' Carries what the template wizard needs to insert a dynamic template: its folder, its short name
' and, when there is exactly one, its template file.
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.Powerpoint.TemplateWizard

Namespace LibraryV2.Insert
Public Class DynamicTemplateForInsertion: Implements IDynamicTemplateForInsertion
	Public Sub New(templateFolderPath As StructuredPath, templateName As String, singleTemplateFileName As String)
		_TemplateFolderPath = templateFolderPath
		_TemplateName = templateName
		_SingleTemplateFileName = singleTemplateFileName
	End Sub
	''' <summary>
	''' A template that is not dynamic yields Nothing, so callers must check the result.
	''' </summary>
	Public Shared Function From(template As Template) As DynamicTemplateForInsertion
		If Not template.IsDynamic() Then _
			Return Nothing

		Dim potxFiles = template.GetPotxFiles()
		' The full path is kept only when GetPotxFiles returns exactly one file. Zero files, or
		' two or more, leave it Nothing, so consumers must handle the case with no single file.
		Dim singlePotxFileName As String = If(potxFiles.Count = 1, potxFiles.Single.FullName, Nothing)

		Return New DynamicTemplateForInsertion(template.TemplateFolder.ToStructuredPath(), template.ShortName,
		                                       singlePotxFileName)
	End Function

	Public ReadOnly Property TemplateFolderPath As StructuredPath Implements IDynamicTemplateForInsertion.TemplateFolderPath
	Public ReadOnly Property TemplateName As String Implements IDynamicTemplateForInsertion.TemplateName
	Public ReadOnly Property SingleTemplateFileName As String Implements IDynamicTemplateForInsertion.SingleTemplateFileName
End Class
End Namespace
