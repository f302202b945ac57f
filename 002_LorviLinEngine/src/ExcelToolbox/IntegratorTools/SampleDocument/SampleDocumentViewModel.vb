' Backs the dialog that builds a sample workbook for a chosen table style and language. The
' constructor fails early when the language's template is absent, then proposes a name and folder
' from the active workbook and picks the first style. Browsing only changes FolderPath. Generating
' validates the name and folder and either shows the errors or copies the template to the target
' path and passes it to SampleDocumentCreator, closing the dialog after success or failure.
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Style
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Integrator
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports Microsoft.Office.Interop

Namespace ExcelToolbox.IntegratorTools.SampleDocument

    Public Class SampleDocumentViewModel
        Inherits Common.Wpf.NotifyPropertyChangedBase

        Private ReadOnly _inputsValidation As PowerPoint.Finalization.InputsValidation
        Private ReadOnly _workbook As MsExcel.Workbook
        Private ReadOnly _singleFolderBrowser As ISingleFolderBrowser

        ''' <summary>
        ''' Only these two languages are offered, and each needs its own template file.
        ''' </summary>
        Public Shared ReadOnly Property Languages As IEnumerable(Of SupportedLanguages) =
             New SupportedLanguages() {SupportedLanguages.French, SupportedLanguages.English}

        Public ReadOnly Property Styles As IEnumerable(Of String)

        Public Property SelectedStyle As String

        ''' <summary>
        ''' The initializer runs before the constructor body, so the template check in New looks for
        ''' the French file.
        ''' </summary>
        Public Property SelectedLanguage As SupportedLanguages = SupportedLanguages.French

        Private _nameWithoutExtension As String

        Public Property NameWithoutExtension As String
            Get
                Return _nameWithoutExtension
            End Get
            Set(value As String)
                ' Notifies only when the value actually changes.
                If value = _nameWithoutExtension Then Return
                _nameWithoutExtension = value
                NotifyPropertyChanged(NameOf(NameWithoutExtension))
            End Set
        End Property

        Private _folderPath As String

        Public Property FolderPath As String
            Get
                Return _folderPath
            End Get
            Set(value As String)
                If value = _folderPath Then Return
                _folderPath = value
                NotifyPropertyChanged(NameOf(FolderPath))
            End Set
        End Property


        Private _fileNameErrorMessage As String

        Public Property FileNameErrorMessage As String
            Get
                Return _fileNameErrorMessage
            End Get
            Set(value As String)
                ' Always notifies, together with HasFileNameError, which is derived from this
                ' message, so bound error indicators refresh.
                _fileNameErrorMessage = value
                NotifyPropertiesChanged(NameOf(FileNameErrorMessage), NameOf(HasFileNameError))
            End Set
        End Property


        Private _filePathErrorMessage As String

        Public Property FilePathErrorMessage As String
            Get
                Return _filePathErrorMessage
            End Get
            Set(value As String)
                _filePathErrorMessage = value
                NotifyPropertiesChanged(NameOf(FilePathErrorMessage), NameOf(HasFilePathError))
            End Set
        End Property

        Public ReadOnly Property HasFileNameError As Boolean
            Get
                Return Not String.IsNullOrEmpty(FileNameErrorMessage)
            End Get
        End Property


        Public ReadOnly Property HasFilePathError As Boolean
            Get
                Return Not String.IsNullOrEmpty(FilePathErrorMessage)
            End Get
        End Property

        Public Property BrowseCommand As ICommand = New ActionCommand(AddressOf GetUserSelectedFolder, True, "Excel Sample Document browse")
        ''' <summary>
        ''' The command parameter must be the dialog Window, which is hidden while working and
        ''' closed afterwards.
        ''' </summary>
        Public Property GenerateCommand As ICommand = New ActionCommand(Sub(o) GenerateSampleDocument(CType(o, Window)), True, "Excel Sample Document generate")

        Public Sub New(singleFolderBrowser As ISingleFolderBrowser)
            _singleFolderBrowser = singleFolderBrowser
            ThrowIfModelFileDoesNotExist()
            _workbook = Engine.Excel.Application.ActiveWorkbook
            _inputsValidation = New PowerPoint.Finalization.InputsValidation

            ' Default name is the active workbook's name without extension plus "_Ref_Doc", e.g.
            ' Budget.xlsx gives Budget_Ref_Doc.
            _nameWithoutExtension = $"{Path.GetFileNameWithoutExtension(_workbook.Name)}_Ref_Doc"
            FolderPath = _workbook.Path

            _Styles = StyleLibrary.GetInstance(True).OrderedNames
            ' First throws when the library has no style names.
            SelectedStyle = Styles.First()
        End Sub

        Private Sub ThrowIfModelFileDoesNotExist()
            If Not File.Exists(GetTemplatePath()) Then
                Throw New ErrorMessageException(String.Format(Messages.SampleDocument.Xls.TemplateMissing, GetTemplateFileName()))
            End If
        End Sub

        Private Sub GetUserSelectedFolder()
            ' Browsing starts in the active workbook's folder; a Nothing result keeps the current
            ' FolderPath.
            Dim userSelectedFolder As String = _singleFolderBrowser.BrowseSinglePath(_workbook.Path)
            If userSelectedFolder IsNot Nothing Then FolderPath = userSelectedFolder
        End Sub


        Private Sub GenerateSampleDocument(window As Window)
            ' On invalid input both messages are replaced from the validator and the window stays
            ' open.
            If Not _inputsValidation.ValidateSampleDocumentInputs(NameWithoutExtension, FolderPath, ".xlsx") Then
                FileNameErrorMessage = _inputsValidation.FileError
                FilePathErrorMessage = _inputsValidation.PathError
            Else
                Try
                    window.Hide()
                    Dim templatePath As String = GetTemplatePath()

                    Dim fileName As String = NameWithoutExtension & ".xlsx"
                    ' The absolute path is used both for the copy and for opening the workbook.
                    Dim documentPath As String = Path.GetFullPath($"{FolderPath}\{fileName}")

                    ' Close workbook if it is open
                    If File.Exists(documentPath) Then
                        CloseWorkbook(fileName)
                    End If

                    ' Copy workbook template and paste in root folder
                    FileCopy(templatePath, documentPath)

                    ' Create sample document
                    Dim style As TableStyle = StyleLibrary.GetInstance(True).GetThemeByName(SelectedStyle)
                    SampleDocumentCreator.Create(documentPath, style)
                Catch ex As Exception
                    ' Errors from copying or filling are reported through the engine instead of
                    ' leaving the command.
                    Engine.Instance.HandleException(ex, "Excel Sample Document", True, Nothing)
                Finally
                    window.Close()
                End Try
            End If
        End Sub

        Private Shared Sub CloseWorkbook(fileName As String)
            ' Matched by file name only; does nothing when no open workbook has that name.
            Engine.Excel.Application.Workbooks.GetByName(fileName)?.Close()
        End Sub

        ''' <summary>
        ''' The template sits in the binaries folder and depends on SelectedLanguage at call time.
        ''' </summary>
        Private Function GetTemplatePath() As String
            Dim fileName As String = GetTemplateFileName()
            Dim folder As String = Common.Config.FileSystem.BinariesFolder
            Return Common.Helpers.PathHelper.Combine(folder, fileName)
        End Function

        Private Function GetTemplateFileName() As String
            Return $"SampleDoc_{SelectedLanguage.ToShortLanguageCode()}.xlsx"
        End Function

    End Class
End Namespace
