' Runs the Send window. The output is named after the presentation or after the selected slide
' range. Once the names are valid, a finalizer writes the output into the system temp folder, and
' the result goes to SendAsMail. No folder is chosen here, so validation is only the name check
' plus the save prompt. Setting SlidesSelectionMode regenerates both names, replacing anything the
' user typed.
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint
Imports LorviLin.Engine.PowerPoint.Finalization.Finalizers
Imports LorviLin.Engine.PowerPoint.Finalization.ViewModels
Imports LorviLin.Stats.Tracking
Imports LorviLin.Engine.Tools.PDF
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Namespace PowerPoint.Finalization.ViewModels

Public Class SendWindowViewModel : Inherits SendAndFinalizeWindowViewModelBase
    Private ReadOnly _pdfMerger As IPdfMerger
    Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application


    Public Sub New(pdfMerger As IPdfMerger, application As Microsoft.Office.Interop.PowerPoint.Application)
        MyBase.New(application, New FinalizeCheckboxesViewModel(True))

        TitleLabel = Messages.PowerPoint.Publish.Title
        ValidateLabel = Messages.PowerPoint.Publish.Send
        ValidateCommand = New ActionCommand(AddressOf TrySendDocument, True, "PowerPoint Finalize Send")
        _pdfMerger = pdfMerger
        _application = application
        FirstFileNameWithoutExtension = GetNameOfPresentation()
    End Sub

    Public Overrides Property TitleLabel As String
    Public Overrides Property ValidateLabel As String


    ''' <summary>
    ''' Setting the mode regenerates both names, so edits to either name are lost when the mode
    ''' changes.
    ''' </summary>
    Public Overrides Property SlidesSelectionMode As SlidesSelectionMode
        Get
            Return MyBase.SlidesSelectionMode
        End Get
        Set(value As SlidesSelectionMode)
            MyBase.SlidesSelectionMode = value
            FirstFileNameWithoutExtension = GetNameOfPresentation()
            SecondFileNameWithoutExtension = GetNameOfPresentation()
        End Set
    End Property

    Public Overrides Property ValidateCommand As ICommand

    ''' <summary>
    ''' Same two-phase order as the Finalize window. Names are checked first, and the save prompt
    ''' runs only when both pass. The second prompt runs only after the first succeeded, on the same
    ''' presentation.
    ''' </summary>
    Private Function BothInputsAreValids() As Boolean
        Dim firstFileNameIsValid As Boolean = FolderAndFirstFileNameInputsValidation.ValidateFileName(FirstFileNameWithoutExtension)
        Dim secondFileNameIsValid As Boolean = True
        If UseDifferentNames Then
            secondFileNameIsValid = SecondFileNameInputValidation.ValidateFileName(SecondFileNameWithoutExtension)
        End If

        If firstFileNameIsValid = False OrElse secondFileNameIsValid = False Then
            Return False
        End If

        firstFileNameIsValid = InputsValidation.ValidateSendInputsAndSaveIfNeeded(Presentation)
        If UseDifferentNames AndAlso firstFileNameIsValid Then
            secondFileNameIsValid = InputsValidation.ValidateSendInputsAndSaveIfNeeded(Presentation)
        End If

        If firstFileNameIsValid = False Then
            Return False
        End If

        Return secondFileNameIsValid
    End Function

    Private Sub TrySendDocument(window As Window)
        If Not BothInputsAreValids() Then
            ' Only name messages are refreshed, since this window has no folder input.
            NotifyPropertiesChanged(NameOf(FirstFileNameErrorMessage), NameOf(SecondFileNameErrorMessage))
            Return
        End If

        ' The window is closed before finalizing, and there is no Try here. A failure after this
        ' line leaves the window already gone.
        window.Close()
        Dim finalizeOptions = FinalizeCheckboxesViewModel.GetFinalizeOptions(PresentationFileFormat, SlidesSelectionMode)

        ' An empty second name falls back to the first before it reaches the factory.
        SecondFileNameWithoutExtension = If(String.IsNullOrEmpty(SecondFileNameWithoutExtension), FirstFileNameWithoutExtension, SecondFileNameWithoutExtension)
        ' Output goes to the system temp folder, because the file only serves as the mail
        ' attachment.
        Dim finalizer As IFinalizer = New FinalizerFactory(Presentation, finalizeOptions, FirstFileNameWithoutExtension, SecondFileNameWithoutExtension, Path.GetTempPath, _pdfMerger, _application).Build(finalizeOptions.FileFormat, AddPdf.AddedPdfPaths)
        Dim outputPresentation As IFinalizedPresentation = finalizer.FinalizePresentation()
        outputPresentation.SendAsMail()
        TrackStats()
        StatsTracker.TrackSingleAction(LorviLinActions.PPTSendMail, New FinalizeMetadata(finalizeOptions))
    End Sub


    Private Sub TrackStats()
        If Not MergingPdfs Then
            Return
        End If

        StatsTracker.TrackSingleAction(LorviLinActions.PPTSendMailWithPDF)
        StatsTracker.TrackRepeatedActions(LorviLinActions.PPTSendNumberAddedPDF, AddPdf.AddedPdfs.Count(), Nothing)
    End Sub

    ''' <summary>
    ''' For "Deck.pptx" with slides 2, 3, 4 and 7 selected, the result is "Deck (slides 2-4, 7)".
    ''' With slide 5 alone it is "Deck (slide 5)".
    ''' </summary>
    Private Function GetNameOfPresentation() As String
        If SlidesSelectionMode = PowerPoint.Finalization.SlidesSelectionMode.FullPresentation Then
            Return Path.GetFileNameWithoutExtension(Presentation.Name)
        Else
            Dim selection = Presentation.Application.ActiveWindow.Selection
            Dim selectedSlides = selection.SaferSlides()
            ' Numbers are sorted because CreateIntervals needs ascending input to find consecutive
            ' runs.
            Dim selectedSlidesIndex = selectedSlides.Select(Function(slide As Microsoft.Office.Interop.PowerPoint.Slide) slide.SlideNumber).OrderBy(Function(i As Integer) i).ToList()
            Dim intervals = CreateIntervals(selectedSlidesIndex)
            Dim intervalStrings = intervals.Select(AddressOf CreateStringFromInterval)
            Dim fileNamePart = Path.GetFileNameWithoutExtension(Presentation.Name)
            Dim selectionPart = String.Join(", ", intervalStrings)
            ' The plural follows the number of slides, not intervals, so slides 2-3 alone still
            ' read "slides".
            Dim slidePart = If(selectedSlides.Count() > 1, "slides", "slide")
            Return $"{fileNamePart} ({slidePart} {selectionPart})"
        End If
    End Function

    ''' <summary>
    ''' Equal bounds print one number; otherwise it prints "start-end".
    ''' </summary>
    Private Shared Function CreateStringFromInterval(interval As (Integer, Integer)) As String
        Dim bound1 As Integer = interval.Item1
        Dim bound2 As Integer = interval.Item2

        If bound1 = bound2 Then
            Return bound1.ToString()
        End If

        Return $"{bound1}-{bound2}"
    End Function

    ''' <summary>
    ''' Needs a non-empty, ascending list, since numbers(0) is read at once. With [2, 3, 4, 7] a gap
    ''' appears only at 4 to 7. That adds (2, 4) and restarts at 7, and the final Add closes (7, 7).
    ''' </summary>
    Private Shared Function CreateIntervals(numbers As List(Of Integer)) As List(Of (Integer, Integer))
        Dim result As New List(Of (Integer, Integer))
        Dim curStart As Integer = numbers(0)

        For i As Integer = 0 To numbers.Count - 2

            If numbers(i) + 1 <> numbers(i + 1) Then
                result.Add((bound1:=curStart, bound2:=numbers(i)))
                curStart = numbers(i + 1)
            End If
        Next

        ' Closes the last run, which the loop never adds. A single number gives one interval with
        ' equal bounds.
        result.Add((bound1:=curStart, bound2:=numbers.Last))
        Return result
    End Function

End Class
End Namespace
