' Saves the style library to a directory in two forms, a binary file and a JSON file built from a
' StyleLibraryDTO, and loads it back from one of them. After saving, the library's change handler,
' if any, is told that Excel styles are out of date. Load prefers the JSON file when
' ShouldLoadStylesFromJsonFile allows it. Otherwise it deletes that file, reads the binary one and
' then sets up the theme creation and table style extraction services on the result.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.FileIO
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Excel.MiseEnPage.DTO
Imports LorviLin.Engine.Tools.Serialization

Namespace ExcelToolbox.Formatting
Public Class StyleLibraryPersistence
    Inherits BaseSerializationPersistence

    Private Const BinFileName As String = "save.bin"
    Private Const JsonFileName As String = "styleLibrary.json"

    Private ReadOnly _styleLibrary As IStyleLibrary

    ''' <summary>
    ''' This is evaluated once, when the type is initialised. Both public paths below always point
    ''' into this default folder, even for an instance built with another directory.
    ''' </summary>
    Private Shared ReadOnly DefaultSaveDirectoryPath As String = FileSystem.ExcelTableStylesFolder(True)

    Public Shared ReadOnly BinFileSavePath As String = Path.Combine(DefaultSaveDirectoryPath, BinFileName)
    Public Shared ReadOnly JsonFileSavePath As String = Path.Combine(DefaultSaveDirectoryPath, JsonFileName)

    Public Sub New(styleLibrary As IStyleLibrary, Optional saveDirectoryPath As String = Nothing)
        MyBase.New(If(saveDirectoryPath, DefaultSaveDirectoryPath), BinFileName, JsonFileName)
        _styleLibrary = styleLibrary
    End Sub

    ''' <summary>
    ''' Binary is written first, then JSON. An exception from either one stops the method before the
    ''' success log and the change signal.
    ''' </summary>
    Public Sub Save()
        Log.Info("Saving Style Library Object")

        SerializeAsBinary(_styleLibrary)

        SerializeAsJson()


        Log.Info("Saving Style Library Object : Success")

        TriggerTemplatesAndStylesHaveChanged()
    End Sub

    ''' <summary>
    ''' The library is mapped to its DTO first, so the JSON file holds the DTO shape, which
    ''' DeserializeFromJson maps back with ToStyleLibrary.
    ''' </summary>
    Private Overloads Sub SerializeAsJson()
        Dim styleLibraryToSerialize As StyleLibraryDTO = StyleLibraryDTO.CreateFrom(_styleLibrary)
        SerializeAsJson(styleLibraryToSerialize)
    End Sub

    ''' <summary>
    ''' A library with no change handler is saved without any notification.
    ''' </summary>
    Private Sub TriggerTemplatesAndStylesHaveChanged()
        If _styleLibrary.TemplatesAndStylesChangeHandler Is Nothing Then
            Return
        End If
        _styleLibrary.TemplatesAndStylesChangeHandler.SignalExcelStylesOutOfDate()
    End Sub

    Public Shared Function Load(Optional directoryPath As String = Nothing) As StyleLibrary
        directoryPath = If(directoryPath, DefaultSaveDirectoryPath)
        Dim jsonFilePath As String = GetFilePath(directoryPath, JsonFileName)
        Dim binFilePath As String = GetFilePath(directoryPath, BinFileName)

        If ShouldLoadStylesFromJsonFile(jsonFilePath, binFilePath) Then
            Log.Info("Loading Style Library: use Json format")
            Return DeserializeFromJson(jsonFilePath)
        Else
            ' When the binary file is used, the JSON file is removed first, so the two files
            ' cannot diverge later.
            FileDeleter.SaferDelete(jsonFilePath)
            Log.Info("Loading Style Library: use binary format")
            Dim styleLibraryFromBinFile As StyleLibrary = DeserializeFromBinary(Of StyleLibrary)(binFilePath)
            ' These two services are set up explicitly after binary deserialisation. The JSON
            ' branch does not call them here.
            styleLibraryFromBinFile.InitializeThemeCreationService()
            styleLibraryFromBinFile.InitializeTableStyleExtractionService()

            Return styleLibraryFromBinFile
        End If
    End Function

    Public Shared Overloads Function DeserializeFromJson(jsonFilePath As String) As StyleLibrary
        Return DeserializeFromJson(Of StyleLibraryDTO)(jsonFilePath).ToStyleLibrary()
    End Function
End Class
End Namespace
