Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileIO
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging

Namespace ExcelToolbox.Formatting
''' <summary>
''' Manages the theme files that store the StyleLibrary
''' </summary>
Friend Class ThemeCreationService
    ' Workbook default theme name
    Public Const DefaultThemeName As String = "Default Theme"

    ' Try fitting a new name for a new theme for no more than 50 tries
    Private Const MaxNameFindIteration As Integer = 50

    ' Added file name with an index: name (1), name (2)
    Private Const AddedFileNameIndexFormat As String = " ({0})"

    ''' <summary>
    ''' TableStyleExtractionService required for the instance to create themes from templates
    ''' </summary>
    Private ReadOnly _tableStyleExtractionService As TableStyleExtractionService

    'Path where TemplateFiles contains the default template files to create a default theme
    Public ReadOnly Property DefaultTemplatePath As String

    ''' <summary>
    ''' Allows custom creating the default template path location.
    ''' </summary>
    Private ReadOnly Property CreationLocationPath As String

    Public Sub New(tableStyleExtractionService As TableStyleExtractionService,
                   defaultTemplatePath As String,
                   creationLocationPath As String)
        _tableStyleExtractionService = tableStyleExtractionService

        Me.DefaultTemplatePath = defaultTemplatePath
        Me.CreationLocationPath = creationLocationPath
    End Sub

    ''' <summary>
    ''' Uses a template Theme to create the new theme file
    ''' </summary>
    ''' <param name="templateFilePath">The Xlsm path of the template theme</param>
    ''' <param name="name">The new name of the theme to be created</param>
    ''' <returns>The newly created theme</returns>
    Friend Function CreateFromTemplate(templateFilePath As String, name As String) As TableStyle
        ' The copy may get an indexed file name such as "Budget (1).xlsm", so the returned path
        ' can differ from name plus ".xlsm". The theme name written inside the file is still the
        ' requested name.
        Dim newXlsmPath As String = DuplicateTableStyleFile(templateFilePath, name)
        ' The theme name is changed before extraction, so the extracted TableStyle carries the new
        ' name rather than the template's.
        TableStyle.ChangeThemeNameInExcelFile(name, newXlsmPath)
        Dim newTheme As TableStyle = _tableStyleExtractionService.ExtractTableStyleFromFile(New FileInfo(newXlsmPath))
        newTheme.LastModificationDate = DateTime.Now.ToLocalDisplayableTime
        Return newTheme
    End Function

    ''' <summary>
    ''' Duplicates the source file to the standard theme location via a copy
    ''' </summary>
    Private Function DuplicateTableStyleFile(sourceFilePath As String, newThemeName As String) As String
        ' A missing template is reported as a corrupted style library. It is logged as fatal and
        ' no file is created.
        If Not File.Exists(sourceFilePath) Then
            Log.Fatal($"Style Library Edition Failed: template file missing ({sourceFilePath})", Nothing)
            Throw New ErrorMessageException(Messages.Instance.Excel.StyleLib.StyleLibraryIsCorrupted)
        End If
        Dim newFileName As String = $"{newThemeName}{".xlsm"}"
        Dim destinationXlsFilePath As String = Path.Combine(CreationLocationPath, newFileName)
        Dim info As New FileInfo(destinationXlsFilePath)
        ' This looks for a free path by appending " (n)" to the base name, with at most
        ' MaxNameFindIteration attempts.
        Dim nameAvailableFilePath As String = NameFinder.FindAvailableFilePath(info, MaxNameFindIteration, "", AddedFileNameIndexFormat)
        ' File.Copy without overwrite throws if the target already exists, so the path found above
        ' must still be free.
        File.Copy(sourceFilePath, nameAvailableFilePath)
        Return nameAvailableFilePath
    End Function
End Class
End Namespace
