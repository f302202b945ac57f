' Keeps the ordered list of PDFs a user picks to add during finalization. Add opens a multi-file
' browser at the remembered folder, wraps each path in an item view model and wires its move and
' delete requests back here. Every insert, move or removal ends with UpdateItemsProperties, which
' renumbers the items and resets their first and last flags.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.Finalization.ViewModels
Public Class AddPdfViewModel

    Private ReadOnly _multipleFilesBrowser As IMultipleFilesBrowser

    ''' <summary>
    ''' A bug - so it seems - in the way elements are added of removed in a observable collection, exists in WPF
    ''' Problems with binding values if the observable collection is listed/bound in WPF
    ''' So this list is natural - except the AddedPdfs list - but should be useless, and only meant as a lame workaround
    ''' </summary>
    Private ReadOnly Property Test As New List(Of AddedPdfViewModel)

    Public ReadOnly Property AddedPdfs As New ObservableCollection(Of AddedPdfViewModel)

    Public ReadOnly Property AddPdf As Input.ICommand = New Tools.LorviLinTheme.Commands.
        ActionCommand(Sub(obj As Object) Add(),
                      True,
                      "Insert PDF browse")

    ''' <summary>
    ''' Builds a new list on each call, giving a snapshot of the paths in their current order.
    ''' </summary>
    Public ReadOnly Property AddedPdfPaths As List(Of String)
        Get
            Return AddedPdfs.Select(Function(pdf As AddedPdfViewModel) pdf.Path).ToList
        End Get
    End Property

    Sub New(multipleFilesBrowser As IMultipleFilesBrowser)
        _multipleFilesBrowser = multipleFilesBrowser
    End Sub

    ''' <summary>
    ''' Kept in the shared system-state settings, so the next browse starts where the last one
    ''' ended.
    ''' </summary>
    Private Property FolderToOpen As String
        Get
            Return Config.LocalSettings.SystemState.Instance.LastOpenFolderToAddPdfDuringFinalization
        End Get
        Set(value As String)
            Config.LocalSettings.SystemState.Instance.LastOpenFolderToAddPdfDuringFinalization = value
        End Set
    End Property

    Public Sub Add()
        ' With no folder remembered yet the browser starts from %userprofile%; a null or empty
        ' selection changes nothing.
        Dim pdfPaths As List(Of String) = _multipleFilesBrowser.BrowseMultiplePaths(Tools.CommonTools.GetCleanFolderName(If(FolderToOpen, "%userprofile%")))?.ToList
        If IsNothing(pdfPaths) OrElse Not pdfPaths.Any Then Return
        ' Only the last selected path sets the remembered folder.
        FolderToOpen = GetFolderName(pdfPaths.Last)
        pdfPaths.ForEach(
            Sub(pdf As String)
                Dim addedPdf = New AddedPdfViewModel(pdf)
                AddEventHandlers(addedPdf)
                AddedPdfs.Add(addedPdf)
                UpdateItemsProperties()
            End Sub)
    End Sub

    ''' <summary>
    ''' Without these handlers the item's commands would raise events that nothing handles.
    ''' </summary>
    Private Sub AddEventHandlers(pdf As AddedPdfViewModel)
        AddHandler pdf.AskToMoveUp, AddressOf MoveUp
        AddHandler pdf.AskToMoveDown, AddressOf MoveDown
        AddHandler pdf.AskToBeDeleted, AddressOf Remove
    End Sub

    Private Sub MoveUp(pdf As AddedPdfViewModel)
        AddedPdfs.Move(pdf, False, False)
        UpdateItemsProperties()
    End Sub

    Private Sub MoveDown(pdf As AddedPdfViewModel)
        AddedPdfs.Move(pdf, True, False)
        UpdateItemsProperties()
    End Sub

    Private Sub Remove(pdf As AddedPdfViewModel)
        AddedPdfs.Remove(pdf)
        Test.Clear()
        UpdateItemsProperties()
    End Sub

    ''' <summary>
    ''' Index is the 1-based position: with three items they get 1, 2 and 3, only the first is
    ''' IsFirst and only the third is IsLast, while a single item is both.
    ''' </summary>
    Private Sub UpdateItemsProperties()
        AddedPdfs.ForEach(Sub(pdFtoInsert)
                              pdFtoInsert.Index = AddedPdfs.IndexOf(pdFtoInsert) + 1
                              pdFtoInsert.IsLast = pdFtoInsert.Index = AddedPdfs.Count
                              pdFtoInsert.IsFirst = pdFtoInsert.Index = 1
                          End Sub)
    End Sub

    ''' <summary>
    ''' C:\Docs\a.pdf gives C:\Docs, and a path without a backslash gives an empty string.
    ''' </summary>
    Private Function GetFolderName(filePath As String) As String
        Dim str As String() = filePath.Split("\"c)
        Return String.Join("\", str.Take(str.Length - 1))
    End Function

End Class
End Namespace
