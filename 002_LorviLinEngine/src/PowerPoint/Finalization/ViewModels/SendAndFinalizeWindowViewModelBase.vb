' Shared state behind the PowerPoint send and finalize windows: output format, file names, slide
' selection mode and the list of PDFs to append, while derived classes supply the title, the
' validate label and the validate command. The format drives the name options: choosing both
' formats switches UseDifferentNames on, which copies the first name into the second, and any
' other format sets it to Nothing and clears the second name. Name errors are held in two
' InputsValidation objects. The constructor creates those objects and sets the checkbox view model
' before any setter that touches them runs.
Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Common.Najax
Imports LorviLin.Engine.HMI.WPFTools.Document
Imports LorviLin.Engine.PowerPoint.Finalization.ViewModels
Imports LorviLin.Engine.PowerPoint.Finalization.ViewModels.PresentationFinalization
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.Finalization.ViewModels

Public MustInherit Class SendAndFinalizeWindowViewModelBase : Inherits Common.Wpf.NotifyPropertyChangedBase

#Region "Checkboxes properties"

    Public Property FinalizeCheckboxesViewModel As FinalizeCheckboxesViewModel

    Public Property AddPdf As AddPdfViewModel

    Public Property HasSelectedSlides As Boolean

#End Region

#Region "Input validation"

    ''' <summary>
    ''' Backs FirstFileNameErrorMessage, which has no setter, so changes to this error raise no
    ''' notification from this class.
    ''' </summary>
    Protected ReadOnly FolderAndFirstFileNameInputsValidation As InputsValidation
    Protected Property SecondFileNameInputValidation As InputsValidation

#End Region

    Public MustOverride Property TitleLabel As String
    Public MustOverride Property ValidateLabel As String
    Public MustOverride Property ValidateCommand As ICommand
    ''' <summary>
    ''' Taken from the active presentation once, in the constructor, so a later switch of active
    ''' presentation is not seen.
    ''' </summary>
    Protected ReadOnly Presentation As Microsoft.Office.Interop.PowerPoint.Presentation

#Region "File name management"

    Private _presentationFileFormat As PresentationFileFormat

    Public Const PdfExtension As String = ".pdf"
    Private Const PowerPointExtension As String = ".pptx"

    ''' <summary>
    ''' The format setter keeps this Nothing for a single format and sets it to True for both
    ''' formats.
    ''' </summary>
    Private _useDifferentNames As Boolean?

    Public Property UseDifferentNames As Boolean?
        Get
            Return _useDifferentNames
        End Get

        Set(value As Boolean?)

            ' With nullables, = yields Nothing when either side is Nothing, and If treats that as
            ' False, so any change to or from Nothing runs the body and notifies.
            If _useDifferentNames = value Then
                Return
            End If

            _useDifferentNames = value
            ' Only True, while both formats are chosen, reaches the copy, because the inner test
            ' rules out Nothing. For example, a first name of Report makes the second name Report
            ' and clears its error.
            If UseDifferentNames Is Nothing OrElse UseDifferentNames Then
                If PresentationFileFormat = PresentationFileFormat.BothFormats AndAlso
               Not UseDifferentNames Is Nothing Then
                    SecondFileNameWithoutExtension = FirstFileNameWithoutExtension
                    SecondFileNameErrorMessage = String.Empty
                End If
            End If
            ' False empties the second name, while Nothing leaves it as it is.
            If UseDifferentNames IsNot Nothing AndAlso Not UseDifferentNames Then
                SecondFileNameWithoutExtension = String.Empty
            End If

            NotifyPropertiesChanged(NameOf(FileNameOptionsDisplayed),
                                    NameOf(UseDifferentNames))
        End Set
    End Property

    ''' <summary>
    ''' Label for the name toggle: empty for Nothing, the UniqueName message for True and the
    ''' DifferentNames message for False.
    ''' </summary>
    Public ReadOnly Property FileNameOptionsDisplayed As String
        Get
            If UseDifferentNames Is Nothing Then
                Return String.Empty
            End If
            Return If(UseDifferentNames, Messages.PowerPoint.Publish.UniqueName, Messages.PowerPoint.Publish.DifferentNames)
        End Get
    End Property

    Public ReadOnly Property IsPptxOrBothFormats As Boolean
        Get
            Return PresentationFileFormat <> PresentationFileFormat.Pdf
        End Get
    End Property

    Public ReadOnly Property IsBothFormats As Boolean
        Get
            Return PresentationFileFormat = PresentationFileFormat.BothFormats
        End Get
    End Property
    ''' <summary>
    ''' If filename s are the same, one have to change, but checkbox can't be shown without putting the first file name in the text
    ''' </summary>

    Public Property PresentationFileFormat As PresentationFileFormat
        Get
            Return _presentationFileFormat
        End Get
        Set(value As PresentationFileFormat)
            If _presentationFileFormat = value Then
                Return
            End If
            ' The field is stored before the name options change, so the UseDifferentNames setter
            ' already sees the new format and can copy the first name.
            _presentationFileFormat = value

            If PresentationFileFormat = PresentationFileFormat.BothFormats Then
                ' If UseDifferentNames is already True, its setter returns early and no copy
                ' happens.
                UseDifferentNames = True
                SecondFileNameErrorMessage = String.Empty
            Else
                UseDifferentNames = Nothing
                SecondFileNameWithoutExtension = String.Empty
            End If

            ' Extension and the two format flags are derived from the format, so they are
            ' announced here along with it.
            NotifyPropertiesChanged(NameOf(PresentationFileFormat), NameOf(Extension), NameOf(UseDifferentNames), NameOf(IsPptxOrBothFormats), NameOf(IsBothFormats))
        End Set
    End Property

    Public ReadOnly Property Extension As String
        Get
            Return GetExtensionWithSelectedFormat()
        End Get
    End Property

    Private _firstFileNameWithoutExtension As String

    Public Property FirstFileNameWithoutExtension As String
        Get
            Return _firstFileNameWithoutExtension
        End Get
        Set(value As String)
            ' VB string equality treats Nothing and an empty string as equal, so switching between
            ' them raises no notification.
            If value = _firstFileNameWithoutExtension Then
                Return
            End If
            If value <> _firstFileNameWithoutExtension Then
                _firstFileNameWithoutExtension = value
                NotifyPropertyChanged(NameOf(FirstFileNameWithoutExtension))
            End If
        End Set
    End Property

    Private _secondFileNameWithoutExtension As String

    Public Property SecondFileNameWithoutExtension As String
        Get
            Return _secondFileNameWithoutExtension
        End Get
        Set(value As String)
            If value = _secondFileNameWithoutExtension Then
                Return
            End If
            If value <> _secondFileNameWithoutExtension Then
                _secondFileNameWithoutExtension = value
                NotifyPropertyChanged(NameOf(SecondFileNameWithoutExtension))
            End If
        End Set
    End Property

#End Region

#Region "Errors messages"

    Public ReadOnly Property FirstFileNameErrorMessage As String
        Get
            Return FolderAndFirstFileNameInputsValidation.FileError
        End Get
    End Property

    ''' <summary>
    ''' Writes straight into the second validation object and announces the change so that a bound
    ''' error text updates.
    ''' </summary>
    Public Property SecondFileNameErrorMessage As String
        Get
            Return SecondFileNameInputValidation.FileError
        End Get
        Set(value As String)
            SecondFileNameInputValidation.FileError = value
            NotifyPropertyChanged(NameOf(SecondFileNameErrorMessage))
        End Set
    End Property

#End Region

#Region "Slides selection"

    Private _slidesSelectionMode As SlidesSelectionMode

    Public Overridable Property SlidesSelectionMode As SlidesSelectionMode

        Get
            Return _slidesSelectionMode
        End Get
        Set(value As SlidesSelectionMode)
            ' Compared with the stored field, so the refresh below runs only on a real change. If
            ' the constructor picks the field's default value, EnableOrDisableRefresh is not
            ' called there.
            If _slidesSelectionMode = value Then
                Return
            End If
            _slidesSelectionMode = value
            NotifyPropertyChanged(NameOf(SlidesSelectionMode))
            ' Requires FinalizeCheckboxesViewModel to be set, which the constructor does before it
            ' assigns this property.
            FinalizeCheckboxesViewModel.EnableOrDisableRefresh(_slidesSelectionMode)
        End Set
    End Property

#End Region

#Region "Add PDF"

    ''' <summary>
    ''' Checks if a pdf file should be merger. If not, just remove the merged pdf
    ''' It can only be done if pdf is the only format slected, and if there is an added pdf to be merged
    ''' </summary>
    Protected ReadOnly Property MergingPdfs As Boolean
        Get
            ' True only for PDF-only output with at least one added PDF; any other format, or an
            ' empty list, means no merge.
            Return PresentationFileFormat = PresentationFileFormat.Pdf AndAlso AddPdf.AddedPdfs.Any
        End Get
    End Property

#End Region

    Public Property OptionsIsExpanded As Boolean
        Get
            Return _optionsIsExpanded
        End Get
        Set(value As Boolean)
            _optionsIsExpanded = value
            NotifyPropertyChanged(NameOf(OptionsIsExpanded))
        End Set
    End Property

    Private _optionsIsExpanded As Boolean

    Public Property AddPdfIsExpanded As Boolean
        Get
            Return _addPdfIsExpanded
        End Get

        Set(value As Boolean)
            _addPdfIsExpanded = value
            NotifyPropertyChanged(NameOf(AddPdfIsExpanded))
        End Set
    End Property

    Private _addPdfIsExpanded As Boolean

    ''' <summary>
    ''' Both commands only collapse their section. Expanding goes through the properties, whose
    ''' setters notify even when the value does not change.
    ''' </summary>
    Public Property ShrinkOptions As ICommand = New ActionCommand(Sub() OptionsIsExpanded() = False,
                                                                  True,
                                                                  "Shrink Options")
    Public Property ShrinkAddPdf As ICommand = New ActionCommand(Sub() AddPdfIsExpanded() = False,
                                                                 True,
                                                                 "Shrink AddPdf")

    Public Property NameOptionsCommand As ICommand =
        New ActionCommand(Sub()
                              ' Not Nothing is Nothing in VB, so toggling while no name option
                              ' applies leaves the value Nothing; otherwise the value flips
                              ' between True and False through the setter above.
                              UseDifferentNames = Not UseDifferentNames
                          End Sub,
                          True,
                          "Change file name options")

    Sub New(application As Microsoft.Office.Interop.PowerPoint.Application,
            finalizeCheckboxesViewModel As FinalizeCheckboxesViewModel)

        Me.Presentation = application.ActivePresentation
        Me.FinalizeCheckboxesViewModel = finalizeCheckboxesViewModel
        FolderAndFirstFileNameInputsValidation = New InputsValidation
        SecondFileNameInputValidation = New InputsValidation
        ' The browser shows only *.pdf files, built from PdfExtension and labelled with the
        ' localized message.
        Dim multipleFilesBrowser = New LocalPathBrowser With {
                .Filters = {(("*" + PdfExtension), Messages.FinalizeWindow.AddPdf.ConfigurationFile)}}
        AddPdf = New AddPdfViewModel(multipleFilesBrowser)
        ' Whether any slides are selected in the active window picks the initial mode: selected
        ' slides if there are any, the full presentation otherwise.
        HasSelectedSlides = FolderAndFirstFileNameInputsValidation.IsAnySlideSelected(application.ActiveWindow)
        Me.SlidesSelectionMode = If(HasSelectedSlides, SlidesSelectionMode.SelectedSlides,
                                                       SlidesSelectionMode.FullPresentation)
    End Sub

    ''' <summary>
    ''' BothFormats maps to .pptx; any other value becomes a dot plus the lowercased enum name, so
    ''' Pdf gives .pdf.
    ''' </summary>
    Private Function GetExtensionWithSelectedFormat() As String
        If PresentationFileFormat = PresentationFileFormat.BothFormats Then
            Return PowerPointExtension
        End If
        Return $".{PresentationFileFormat.ToString.ToLower}"
    End Function
End Class
End Namespace
