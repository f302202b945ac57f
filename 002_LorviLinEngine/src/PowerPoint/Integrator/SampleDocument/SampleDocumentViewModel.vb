' View model for the dialog that saves a copy of the active PowerPoint presentation as a sample
' document. The constructor captures the active presentation, proposes a file name and folder from
' it, and preselects the title-only and title-and-content layouts by matching their names.
' BrowseCommand changes the folder. GenerateCommand first validates the name and folder and shows
' any errors through the message and visibility properties. If validation passes, it hides the
' window, saves the copy and hands the copy's path and the layout indices to
' SampleDocumentCreator. The window is closed whether generation succeeds or throws.
Imports System.IO
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.Integrator.SampleDocument
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting
Imports LorviLin.Engine.Tools.Integrator
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Integrator.SampleDocument


    Public Class SampleDocumentViewModel
        Inherits NotifyPropertyChangedBase

        ''' <summary>
        ''' Exposes FileError and PathError from the latest validation, which GenerateSampleDocument
        ''' reads right after calling ValidateSampleDocumentInputs.
        ''' </summary>
        Private ReadOnly _inputsValidation As Finalization.InputsValidation
        ''' <summary>
        ''' This is the active presentation at construction time; a later change of the active
        ''' presentation is not followed.
        ''' </summary>
        Private ReadOnly _presentation As Presentation
        Private ReadOnly _singleFolderBrowser As ISingleFolderBrowser
        Private ReadOnly _tableStyleService As ITableStyleService
        Private ReadOnly _shapeStyleRepository As IShapeStyleRepository

        Public Property NameWithoutExtension As String
        Public Property AvailableLayouts As CustomLayouts
        ''' <summary>
        ''' Typed as Object so the view can bind any item; GenerateSampleDocument casts both layout
        ''' properties to CustomLayout and reads Index inside its Try, so a missing or non-layout
        ''' value ends in the exception handler.
        ''' </summary>
        Public Property SelectedTitleOnlyLayout As Object
        Public Property SelectedTitleAndContentLayout As Object

        Private _folderPath As String
        Public Property FolderPath() As String
            Get
                Return _folderPath
            End Get
            Set
                ' Notifies only on a real change; VB's <> treats Nothing and an empty string as
                ' equal, so switching between the two raises no notification.
                If Value <> _folderPath Then
                    _folderPath = Value
                    NotifyPropertyChanged("FolderPath")
                End If
            End Set
        End Property

        Private _fileNameErrorMessage As String
        Public Property FileNameErrorMessage() As String
            Get
                Return _fileNameErrorMessage
            End Get
            Private Set(ByVal value As String)
                ' Unlike FolderPath, this raises a notification on every set, even when the text
                ' is the same.
                _fileNameErrorMessage = value
                NotifyPropertyChanged("FileNameErrorMessage")
            End Set
        End Property

        Private _filePathErrorMessage As String
        Public Property FilePathErrorMessage() As String
            Get
                Return _filePathErrorMessage
            End Get
            Private Set(ByVal value As String)
                _filePathErrorMessage = value
                NotifyPropertyChanged("FilePathErrorMessage")
            End Set
        End Property

        Public Property GenerateChartsSlide As Boolean

#Region "Error handler"

        Private _fileNameErrorVisibility As Boolean
        Public Property FileNameErrorVisibility As Boolean
            Get
                Return _fileNameErrorVisibility
            End Get
            Set(value As Boolean)
                If value <> _fileNameErrorVisibility Then
                    _fileNameErrorVisibility = value
                    NotifyPropertiesChanged("FileNameErrorVisibility")
                End If
            End Set
        End Property

        Private _filePathErrorVisibility As Boolean
        Public Property FilePathErrorVisibility As Boolean
            Get
                Return _filePathErrorVisibility
            End Get
            Set(value As Boolean)
                If value <> _filePathErrorVisibility Then
                    _filePathErrorVisibility = value
                    NotifyPropertiesChanged("FilePathErrorVisibility")
                End If
            End Set
        End Property
#End Region

#Region "Browse Command"
        Public Property BrowseCommand As ICommand

        Private Sub SelectFolder()
            ' The browser opens at the presentation's folder; a Nothing result leaves FolderPath
            ' unchanged.
            Dim path As String = _singleFolderBrowser.BrowseSinglePath(_presentation.Path)
            If path IsNot Nothing Then
                FolderPath = path
            End If
        End Sub

#End Region

#Region "Generate Command"
        Public Property GenerateCommand As ICommand

        Private Sub GenerateSampleDocument(window As System.Windows.Window)

            ' Validation runs before the window or disk is touched; on failure each non-empty
            ' error is shown and the dialog stays open for correction.
            If Not _inputsValidation.ValidateSampleDocumentInputs(NameWithoutExtension, FolderPath, ".pptx") Then
                If Not String.IsNullOrEmpty(_inputsValidation.FileError) Then DisplayFileError(_inputsValidation.FileError)
                If Not String.IsNullOrEmpty(_inputsValidation.PathError) Then DisplayPathError(_inputsValidation.PathError)
                Return
            End If

            ' The outer Finally closes the window after a successful run and after the inner Catch
            ' has passed a failure to the engine's handler.
            Try
                Try
                    window.Hide()
                    ' With name Deck_Ref_Doc and folder C:\Out, this gives
                    ' C:\Out\Deck_Ref_Doc.pptx.
                    Dim destinationFilePath As String = PathHelper.Combine(FolderPath, NameWithoutExtension & ".pptx")
                    ' The open presentation is left as it is; the creator is given only the path
                    ' of the saved copy.
                    _presentation.SaveCopyAs(destinationFilePath, PpSaveAsFileType.ppSaveAsDefault, MsoTriState.msoTriStateMixed)

                    ' Only indices are passed on, because these layout objects belong to
                    ' _presentation while the creator works from the copy's path.
                    Dim titleOnlyLayoutIndex As Integer = (CType(SelectedTitleOnlyLayout, CustomLayout)).Index
                    Dim titleAndContentLayoutIndex As Integer = (CType(SelectedTitleAndContentLayout, CustomLayout)).Index
                    Dim sampleDocumentOperationsFactory As New SampleDocumentOperationsFactory(_shapeStyleRepository)
                    Dim sampleDocumentCreator As New SampleDocumentCreator(sampleDocumentOperationsFactory)

                    sampleDocumentCreator.Create(destinationFilePath, titleOnlyLayoutIndex, titleAndContentLayoutIndex, GenerateChartsSlide, _tableStyleService)

                Catch ex As Exception
                    Engine.Instance.HandleException(ex, "SampleDoc", True, Nothing)
                End Try

            Finally
                window.Close()
            End Try

        End Sub

#End Region

        Private Sub DisplayFileError(message As String)
            FileNameErrorMessage = message
            FileNameErrorVisibility = True
        End Sub

        Private Sub DisplayPathError(message As String)
            FilePathErrorMessage = message
            FilePathErrorVisibility = True
        End Sub

        Public Sub New(singleFolderBrowser As ISingleFolderBrowser, tableStyleService As ITableStyleService, shapeStyleRepository As IShapeStyleRepository)
            BrowseCommand = New ActionCommand(Sub(o) SelectFolder(), True, "PowerPoint Sample Document browse")
            ' The command parameter must be the dialog Window, because the handler hides and
            ' closes it.
            GenerateCommand = New ActionCommand(New Action(Of Object)(Sub(o As Object) GenerateSampleDocument(CType(o, System.Windows.Window))), True, "PowerPoint Sample Document generate")
            _singleFolderBrowser = singleFolderBrowser
            _tableStyleService = tableStyleService
            _shapeStyleRepository = shapeStyleRepository

            Dim app As Application = Engine.PowerPoint.Application
            _presentation = app.ActivePresentation
            _inputsValidation = New Finalization.InputsValidation()

            ' A presentation named Deck.pptx gets the proposed name Deck_Ref_Doc.
            NameWithoutExtension = $"{Path.GetFileNameWithoutExtension(_presentation.Name)}_Ref_Doc"
            FolderPath = _presentation.Path
            ' Only layouts of the first design's slide master are offered and searched.
            AvailableLayouts = _presentation.Designs(1).SlideMaster.CustomLayouts
            _fileNameErrorVisibility = False
            ' Matches English (title+only, title+content) and French (titre+seul, titre+contenu)
            ' names case-insensitively; when several layouts match, the last one in the collection
            ' wins, and with no match the selection stays Nothing.
            For Each layout As CustomLayout In AvailableLayouts
                If (layout.Name.ContainsWithStringComparison("title", StringComparison.OrdinalIgnoreCase) AndAlso layout.Name.ContainsWithStringComparison("only", StringComparison.OrdinalIgnoreCase)) OrElse (layout.Name.ContainsWithStringComparison("titre", StringComparison.OrdinalIgnoreCase) AndAlso layout.Name.ContainsWithStringComparison("seul", StringComparison.OrdinalIgnoreCase)) Then
                    SelectedTitleOnlyLayout = layout
                End If
                If (layout.Name.ContainsWithStringComparison("title", StringComparison.OrdinalIgnoreCase) AndAlso layout.Name.ContainsWithStringComparison("content", StringComparison.OrdinalIgnoreCase)) OrElse (layout.Name.ContainsWithStringComparison("titre", StringComparison.OrdinalIgnoreCase) AndAlso layout.Name.ContainsWithStringComparison("contenu", StringComparison.OrdinalIgnoreCase)) Then
                    SelectedTitleAndContentLayout = layout
                End If
            Next

        End Sub

    End Class
End Namespace
