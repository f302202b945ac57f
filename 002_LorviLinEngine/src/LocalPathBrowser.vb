' Lets the user pick one or more files or folders through the file dialog of the Office
' application hosting the code. The four public methods each choose a file or folder picker and
' hand it to one of two private overloads, which set single or multiple selection, the start path
' and any Filters before showing the dialog. A cancelled dialog gives Nothing instead of an empty
' result.
Imports Microsoft.Office.Core
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging

Public Class LocalPathBrowser
    Implements ISingleFileBrowser, ISingleFolderBrowser, IMultipleFilesBrowser, IMultipleFoldersBrowser

    ''' <summary>
    ''' Each pair is added as a dialog filter on every browse; Nothing means no filters are added.
    ''' </summary>
    Public Property Filters As ICollection(Of (Filter As String, Description As String))

    Public Overloads Function BrowseSinglePath(initialPath As String) As String Implements ISingleFileBrowser.BrowseSinglePath
        Return BrowseSinglePath(initialPath, MsoFileDialogType.msoFileDialogFilePicker)
    End Function

    Public Function BrowseSingleFolderPath(initialPath As String) As String Implements ISingleFolderBrowser.BrowseSinglePath
        Return BrowseSinglePath(initialPath, MsoFileDialogType.msoFileDialogFolderPicker)
    End Function

    Public Overloads Function BrowseMultiplePaths(initialPath As String) As IEnumerable(Of String) Implements IMultipleFilesBrowser.BrowseMultiplePaths
        Return BrowseMultiplePaths(initialPath, MsoFileDialogType.msoFileDialogFilePicker)
    End Function

    Public Function BrowseMultipleFoldersPaths(initialPath As String) As IEnumerable(Of String) Implements IMultipleFoldersBrowser.BrowseMultiplePaths
        Return BrowseMultiplePaths(initialPath, MsoFileDialogType.msoFileDialogFolderPicker)
    End Function

    Private Overloads Function BrowseSinglePath(initialPath As String, fileDialogType As MsoFileDialogType) As String
        Dim fileDialog = GetOfficeFileDialog(fileDialogType)
        fileDialog.AllowMultiSelect = False
        fileDialog.InitialFileName = initialPath

        AddFilters(fileDialog)

        ' Show returns 0 when the user cancels.
        If fileDialog.Show() = 0 Then
            Return Nothing
        End If

        Dim itemCollection As FileDialogSelectedItems = fileDialog.SelectedItems
        If itemCollection.Count <> 1 Then
            Throw New Exception("More than one item in fileDialog.SelectedItems. shouldn't happen")
        End If

        ' Folder and file pickers both yield the selected path as a string.
        Dim path As String = DirectCast(itemCollection.Cast(Of Object)().ElementAtOrDefault(0), String)
        Return path
    End Function

    Private Overloads Function BrowseMultiplePaths(initialPath As String, fileDialogType As MsoFileDialogType) As IEnumerable(Of String)
        Dim fileDialog = GetOfficeFileDialog(fileDialogType)
        fileDialog.AllowMultiSelect = True
        fileDialog.InitialFileName = initialPath

        AddFilters(fileDialog)

        If fileDialog.Show() = 0 Then
            Return Nothing
        End If

        ' Cast is lazy, so SelectedItems is read when the caller enumerates the result, not here.
        Return fileDialog.SelectedItems.Cast(Of String)()
    End Function

    Private Function GetOfficeFileDialog(fileDialogType As MsoFileDialogType) As FileDialog
        ' The dialog must come from the host application, so the current app type chooses which
        ' one.
        Dim currentAppType = OfficeAppTypeFinder.CurrentAppType

        If currentAppType = Enums.OfficeAppType.PowerPoint Then
            Return Engine.PowerPoint.Application.FileDialog(fileDialogType)
        ElseIf currentAppType = Enums.OfficeAppType.Excel Then
            Return Engine.Excel.Application.FileDialog(fileDialogType)
        ElseIf currentAppType = Enums.OfficeAppType.Word Then
            Return Engine.Word.Application.FileDialog(fileDialogType)
        Else
            ' Logs before throwing, since no dialog can be shown outside PowerPoint, Excel or
            ' Word.
            Log.Fatal("GetOfficeDialog: Couldn't identify app type", Nothing)
            Throw New ComponentModel.InvalidEnumArgumentException(NameOf(OfficeAppTypeFinder.CurrentAppType), CInt(OfficeAppTypeFinder.CurrentAppType.Value), GetType(Enums.OfficeAppType))
        End If
    End Function

    Private Sub AddFilters(browser As FileDialog)
        ' Type.Missing leaves the position argument at its default, so filters are appended in
        ' list order.
        Filters?.ForEach(Sub(filter) browser.Filters.Add(filter.Description, filter.Filter, Type.Missing))
    End Sub

End Class
