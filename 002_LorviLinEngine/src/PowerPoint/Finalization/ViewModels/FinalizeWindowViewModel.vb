' Runs the Finalize window. The output name starts as the presentation name plus a finalize
' suffix, and the folder starts as the presentation's own folder. The user can browse for another
' folder. On OK, names and destination are validated, then a finalizer from FinalizerFactory
' writes the output into the chosen folder, and the result is opened. Error messages come from two
' validation instances, one for the folder and first name and one for the second name. The window
' is closed whether finalization succeeds or throws.
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Win32.Windows
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.Finalization
Imports LorviLin.Engine.PowerPoint.Finalization.Finalizers
Imports LorviLin.Engine.PowerPoint
Imports LorviLin.Engine.PowerPoint.Finalization.ViewModels
Imports LorviLin.Stats.Tracking
Imports LorviLin.Engine.Tools.PDF
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Namespace PowerPoint.Finalization.ViewModels

Public Class FinalizeWindowViewModel
    Inherits SendAndFinalizeWindowViewModelBase

    Private ReadOnly _pdfMerger As IPdfMerger
    Private ReadOnly _singleFolderBrowser As ISingleFolderBrowser
    Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application
    Private _folderPath As String

    ''' <summary>
    ''' Presentation is used only after MyBase.New. For "Q3.pptx" the first name starts as "Q3_"
    ''' followed by the finalize suffix.
    ''' </summary>
    Sub New(pdfMerger As IPdfMerger, singleFolderBrowser As ISingleFolderBrowser, application As Microsoft.Office.Interop.PowerPoint.Application)
        MyBase.New(application, New FinalizeCheckboxesViewModel(False))
        BrowseCommand = New ActionCommand(AddressOf SelectFolder, True, "PowerPoint Finalize browse")
        TitleLabel = Messages.FinalizeWindow.WindowTitle
        ValidateLabel = Messages.Common2.Ok
        ValidateCommand = New ActionCommand(AddressOf TryFinalizeDocument, True, "PowerPoint Finalize")
        _pdfMerger = pdfMerger
        _singleFolderBrowser = singleFolderBrowser
        _application = application
        FirstFileNameWithoutExtension = $"{Path.GetFileNameWithoutExtension(Presentation.Name)}_{Messages.FinalizeWindow.FinalizeSuffix}"
        FolderPath = Presentation.Path
    End Sub

    Public Property BrowseCommand As ICommand
    Public Overrides Property TitleLabel As String
    Public Overrides Property ValidateLabel As String
    Public Overrides Property ValidateCommand As ICommand

    Public Property FolderPath As String
        Get
            Return _folderPath
        End Get
        Set(value As String)
            If value <> _folderPath Then
                _folderPath = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Has no notification of its own. The view rereads it only when TryFinalizeDocument raises the
    ''' change after a failed validation.
    ''' </summary>
    Public ReadOnly Property FolderPathErrorMessage As String
        Get
            Return FolderAndFirstFileNameInputsValidation.PathError
        End Get
    End Property

    Private ReadOnly Property FirstFileNameWithExtension As String
        Get
            Return $"{FirstFileNameWithoutExtension}{Extension}"
        End Get
    End Property

    Private ReadOnly Property SecondFileNameWithExtension As String
        Get
            ' The second file is always a PDF, e.g. "Deck_final" gives "Deck_final.pdf".
            Return $"{SecondFileNameWithoutExtension}.{Finalization.PresentationFileFormat.Pdf.ToString().ToLowerInvariant()}"
        End Get
    End Property

    Private Sub SelectFolder()
        ' The browser opens at the presentation's folder. Nothing, from a cancel, leaves
        ' FolderPath as it was.
        Dim selectedFolder = _singleFolderBrowser.BrowseSinglePath(Me.Presentation.Path)
        If selectedFolder IsNot Nothing Then
            FolderPath = selectedFolder
        End If
    End Sub

    ''' <summary>
    ''' Name checks run first for both inputs, so both messages can show, and the second name counts
    ''' as valid when UseDifferentNames is off. Only when both names pass do the prompting checks
    ''' run. The second file's check runs only after the first passed, so a failed first file
    ''' prompts no further.
    ''' </summary>
    Private Function BothInputsAreValid() As Boolean

        Dim firstFileNameIsValid = FolderAndFirstFileNameInputsValidation.ValidateFileName(FirstFileNameWithoutExtension)
        Dim secondFileNameIsValid = If(UseDifferentNames, SecondFileNameInputValidation.ValidateFileName(SecondFileNameWithoutExtension), True)
        If firstFileNameIsValid = False OrElse secondFileNameIsValid = False Then
            Return False
        End If

        firstFileNameIsValid = FolderAndFirstFileNameInputsValidation.ValidateFinalizeInput(Presentation, FirstFileNameWithExtension, FolderPath)
        If UseDifferentNames AndAlso firstFileNameIsValid Then
            secondFileNameIsValid = SecondFileNameInputValidation.ValidateFinalizeInput(Presentation, SecondFileNameWithExtension, FolderPath)
        End If

        If firstFileNameIsValid = False Then
            Return False
        End If

        Return secondFileNameIsValid
    End Function

    Private Sub TryFinalizeDocument(window As Window)

        If Not BothInputsAreValid() Then
            ' Refreshes all three messages, since any of the validation fields may have changed.
            NotifyPropertiesChanged(NameOf(FolderPathErrorMessage), NameOf(FirstFileNameErrorMessage), NameOf(SecondFileNameErrorMessage))

        Else

            Try

                ' The window is hidden before the work starts and closed in Finally, so it
                ' disappears on success and on failure alike.
                window.Hide()
                Dim finalizeOptions = FinalizeCheckboxesViewModel.GetFinalizeOptions(PresentationFileFormat, SlidesSelectionMode)
                StatsTracker.TrackSingleAction(LorviLinActions.PPTFinalizePresentation, New FinalizeMetadata(finalizeOptions))
                ' An empty second name falls back to the first, so the factory always gets a
                ' usable name.
                SecondFileNameWithoutExtension = If(String.IsNullOrEmpty(SecondFileNameWithoutExtension), FirstFileNameWithoutExtension, SecondFileNameWithoutExtension)
                ' The output goes to _folderPath, the folder that just passed validation.
                Dim finalizer As IFinalizer = New FinalizerFactory(Presentation, finalizeOptions, FirstFileNameWithoutExtension, SecondFileNameWithoutExtension, _folderPath, _pdfMerger, _application).Build(finalizeOptions.FileFormat, AddPdf.AddedPdfPaths)
                Dim outputPresentation As IFinalizedPresentation = finalizer.FinalizePresentation()
                outputPresentation.Open()
                TrackStats()
            Catch e As Exception
                ' The exception is passed to the engine's handler and not rethrown, so Finally
                ' still closes the window.
                Engine.Instance.HandleException(e, "Finalize", True, Nothing)
            Finally
                window.Close()
            End Try


        End If

    End Sub

    Private Sub TrackStats()
        ' Extra statistics are recorded only when PDFs are merged, counting the added PDFs.
        If Not MergingPdfs Then
            Return
        End If

        StatsTracker.TrackSingleAction(LorviLinActions.PPTFinalizeWithPDF)
        StatsTracker.TrackRepeatedActions(LorviLinActions.PPTFinalizeNumberAddedPDF, AddPdf.AddedPdfs.Count(), Nothing)
    End Sub

End Class
End Namespace
