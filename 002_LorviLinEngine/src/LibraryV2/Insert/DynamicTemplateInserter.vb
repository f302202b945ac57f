' Opens the template wizard for one cached dynamic template. Insert takes the folder, the name and
' the optional single content file from the cache and wraps them in a DynamicTemplateForInsertion.
' It then hands that object to GetWizardController, which reads the wizard configuration JSON from
' the same folder.
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.DynamicTemplate
Imports LorviLin.Engine.Powerpoint.TemplateWizard

Namespace LibraryV2.Insert
Public Class DynamicTemplateInserter: Implements IItemsInserter
	Private ReadOnly _cachedTemplate As IEnumerable(Of ICache(Of IStoredDynamicTemplate))

	Public Sub New(templates As List(Of ICache(Of IStoredDynamicTemplate)))
		_cachedTemplate = templates
	End Sub
	Friend Const WizardConfigurationJson As String = "wizardConfiguration.json"
	Public Sub Insert() Implements IItemsInserter.Insert
		' Single needs the list to hold exactly one cached template. An empty or longer list
		' throws before the wizard opens.
		Dim cachedUnit = _cachedTemplate.Single().CachedStorageUnit

		Log.Info($"Opening template wizard {cachedUnit.Name}")

		Dim templateFolderPath As StructuredPath = cachedUnit.LocalFolder.FullName.ToStructuredPath()
		Dim singleTemplateFileName = If(cachedUnit.HasMultipleContentFiles(), Nothing, cachedUnit.GetContentFile.FullName)
		Dim templatName As String = cachedUnit.NameWithoutExtension

		Dim template = New DynamicTemplateForInsertion(templateFolderPath, templatName, singleTemplateFileName)
		Dim wizardController = GetWizardController(template)
		wizardController.DisplayTemplateWizard()
	End Sub
	Public Shared Function GetWizardController(template As DynamicTemplateForInsertion) As WizardController
		' The configuration must sit directly inside the template folder, as
		' <folder>\wizardConfiguration.json.
		Dim configurationPath = template.TemplateFolderPath.Combine(WizardConfigurationJson).PathAsString()

		Dim wizardConfiguration = Configuration.FromFileName(configurationPath)
		Return New WizardController(wizardConfiguration, template)
	End Function
End Class
End Namespace
