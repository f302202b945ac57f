' Saves the template list to a directory as both a binary file and a JSON file. By default this is
' the configured PowerPoint templates folder. Saving first refreshes the list's collections, then
' writes both formats, then refreshes the Backstage view. Loading hands both file names and both
' deserializers to the base loader. Each deserializer attaches file managers to the templates
' before returning the list, and the binary one also rebuilds the template lists first.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Serialization

Namespace PowerpointToolbox.Templates

    Public Class TemplateListPersistence
        Inherits BaseSerializationPersistence

        Private ReadOnly _templateList As ITemplateList

        Private Const BinFileName As String = "TemplateList.bin"
        Private Const JsonFileName As String = "TemplateList.json"

        ''' <summary>
        ''' Shared value, computed once when the type is first used.
        ''' </summary>
        Private Shared ReadOnly DefaultSaveDirectoryPath As String = Common.Config.FileSystem.PowerPointTemplates(True)

        ''' <summary>
        ''' Always points into the default directory, even for instances created with a custom
        ''' saveDirectoryPath.
        ''' </summary>
        Public Shared ReadOnly BinFilePath As String = GetFilePath(DefaultSaveDirectoryPath, BinFileName)

        Public Sub New(templateList As ITemplateList, Optional saveDirectoryPath As String = Nothing)
            ' Passing Nothing selects the default directory through the If coalescing operator.
            MyBase.New(If(saveDirectoryPath, DefaultSaveDirectoryPath), BinFileName, JsonFileName)
            Me._templateList = templateList
        End Sub

        ''' <summary>
        ''' Saves the TemplateList as .bin and .json into the save directory.
        ''' </summary>
        Public Overloads Sub Save()
            ' Runs before either write so the binary and JSON files come from the same refreshed
            ' state.
            _templateList.FillTemplateLists()
            Log.Info("Saving Template List Object")

            SerializeAsBinary(_templateList)
            SerializeAsJson(_templateList)
            ' Reached only after both writes succeed; if serialization throws, the Backstage
            ' refresh and the success log are skipped.
            Backstage.BackstageController.Refresh()
            Log.Info("Saving Template List Object: Success")
        End Sub

        ''' <summary>
        ''' Loads a user defined or Default TemplateList from the provided directory.
        ''' </summary>
        ''' <param name="directoryPath">Path to the chosen directory or 'Nothing' for the Default one</param>
        ''' <returns>A TemplateList object</returns>
        Public Shared Function Load(Optional directoryPath As String = Nothing) As TemplateList
            ' A Nothing directoryPath falls back to the default directory, as in the constructor.
            Return Tools.Serialization.BaseSerializationPersistence.Load(Of TemplateList)(If(directoryPath, DefaultSaveDirectoryPath),
                        JsonFileName, BinFileName, AddressOf DeserializeFromJson, AddressOf DeserializeFromBinary)
        End Function

        Public Shared Function DeserializeFromJson(jsonFilePath As String) As TemplateList
            Dim loadedList = Tools.Serialization.BaseSerializationPersistence.DeserializeFromJson(Of TemplateList)(jsonFilePath)
            loadedList.PopulateTemplatesWithFileManager()
            Return loadedList
        End Function

        Public Shared Function DeserializeFromBinary(binaryFilePath As String) As TemplateList
            Dim loadedList = Tools.Serialization.BaseSerializationPersistence.DeserializeFromBinary(Of TemplateList)(binaryFilePath)
            ' Unlike the JSON path, the binary path rebuilds the template lists before the file
            ' managers are attached.
            loadedList.FillTemplateLists()
            loadedList.PopulateTemplatesWithFileManager()
            Return loadedList
        End Function
    End Class
End Namespace
