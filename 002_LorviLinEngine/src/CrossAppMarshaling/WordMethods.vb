' Exposes Word-side operations as IWordMethods members, each run through the inherited
' InvokeExposedMethod. Before pasting images or text, the Object source is turned into an
' IImportSource with SourceCopier.GetSourceCopy, and an optional destination shape into an
' IExportedWordShape. The remaining members reopen a previous export and focus it, show a success
' toaster the user can switch off, and refresh links only while the license check passes.
Imports Microsoft.Office.Interop.Word
Imports Ninject
Imports XlPictureAppearance = Microsoft.Office.Interop.Excel.XlPictureAppearance
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ExcelExport.Source
Imports LorviLin.Engine.ImportExcel.GoToLastExport
Imports LorviLin.Engine.ImportExcel.ExportedData
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.Tools
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.Tools.Extensions.Word
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Engine.Tools.UI.WPF.Toasters.ViewModels
Imports LorviLin.Engine.Tools.Licensing

Namespace CrossAppMarshaling

    Public Class WordMethods
        Inherits LorviLinOleMarshalObject
        Implements IWordMethods

        Public Function ExposedIsRunningFromTests() As Boolean Implements IWordMethods.ExposedIsRunningFromTests
            Return InvokeExposedMethod(Function() Common.Config.EnvironmentDetector.IsRunningFromTests)
        End Function

        ''' <summary>
        ''' With no destShape, the picture is pasted at the selection with no existing shape to
        ''' fill. Otherwise ExportedWordShapeCopier converts destShape first, and the source pastes
        ''' into it resized to desiredWidth.
        ''' </summary>
        Public Sub ExposedPasteInWordAndResize(selection As Selection, source As Object, desiredWidth As Single, destShape As Object, pictureAppearance As XlPictureAppearance) Implements IWordMethods.ExposedPasteInWordAndResize
            InvokeExposedMethod(
                Sub()
                    Dim s As IImportSource = SourceCopier.GetSourceCopy(source)
                    If destShape Is Nothing Then
                        s.PasteInWordAndResizeFromExcelNoDestShape(selection, desiredWidth, pictureAppearance)
                    Else
                        Dim destShapeForContent As IExportedWordShape = ExportedWordShapeCopier.GetExportedWordShapeCopy(destShape)
                        s.PasteInWordAndResizeFromExcel(selection, desiredWidth, destShapeForContent, pictureAppearance)
                    End If

                End Sub)
        End Sub

        ''' <summary>
        ''' Returns the Field that the converted source creates at the selection for the given text
        ''' and picture appearance.
        ''' </summary>
        Public Function ExposedPasteTextInWord(selection As Selection, text As String, source As Object, pictureAppearance As XlPictureAppearance) As Field Implements IWordMethods.ExposedPasteTextInWord
            Return InvokeExposedMethod(Function()
                                           Dim s As IImportSource = SourceCopier.GetSourceCopy(source)
                                           Return s.PasteTextInWord(selection, text, pictureAppearance)
                                       End Function)
        End Function

        ''' <summary>
        ''' Any exception is logged and turned into False, including a destination that is not a
        ''' WordExportLastDestination. True means the document is open and LastExportFocuser has
        ''' been asked to locate the export with uid.
        ''' </summary>
        Public Function GoToLastExport(destination As Object, uid As String, application As Application) As Boolean Implements IWordMethods.GoToLastExport
            Return InvokeExposedMethod(Function()
                                           Try
                                               Dim destinationLink As WordExportLastDestination = destination
                                               Dim filePath As String = destinationLink.FilePath
                                               Dim documents = application.Documents
                                               ' The document is opened only when it is not already
                                               ' open, so an open document is reused. Unlike the
                                               ' PowerPoint version, no window option is passed to
                                               ' Open.
                                               If Not documents.IsOpen(filePath) Then
                                                   documents.Open(filePath)
                                               End If

                                               LastExportFocuser.GoToLastExportInWord(documents, filePath, uid)
                                               Return True
                                           Catch ex As Exception
                                               Log.Error($"Error in {NameOf(GoToLastExport)}", ex)
                                               Return False
                                           End Try
                                       End Function)
        End Function

        Public Sub DisplayToaster(text As String) Implements IWordMethods.DisplayToaster
            InvokeExposedMethod(
                Sub()
                    ' This flag is separate from the PowerPoint one, so hiding Word success
                    ' messages leaves PowerPoint toasters unaffected. The checkbox callback sets
                    ' it, so once the user ticks the box, later calls return here.
                    If UserSettings.Instance.HideXlsWordLinkCreationSuccessMsg Then
                        Return
                    End If

                    Dim toasterDisplayer = NinjectHelpers.NinjectKernel.Get(Of IToasterDisplayer)
                    toasterDisplayer.Display(
                        New ToasterWithCheckBoxViewModel("", text, Messages.UpdateSuccessWindow.DoNotDisplayCheckBox,
                                                         Sub(isChecked)
                                                             UserSettings.Instance.HideXlsWordLinkCreationSuccessMsg =
                                                                 isChecked
                                                         End Sub))

                End Sub)
        End Sub

        Public Sub UpdateLinksInSelection() Implements IWordMethods.UpdateLinksInSelection
            InvokeExposedMethod(
                Sub()
                    ' When the license check fails, no update is attempted and nothing is reported
                    ' back to the caller.
                    If Not LicensingSystem.CheckLicense() Then
                        Return
                    End If

                    Engine.Word.TryToUpdateData()
                End Sub)
        End Sub
    End Class

End Namespace
