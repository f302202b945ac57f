' Exposes PowerPoint-side operations as IPptMethods members, and every member runs its body
' through the inherited InvokeExposedMethod and returns that call's result. Sources arrive as
' Object. SourceCopier.GetSourceCopy turns each one into an IImportSource before any paste, table
' or hyperlink work is handed to it. The other members reopen a previous export target and focus
' it, show a success toaster the user can turn off through a user setting, or refresh links after
' a license check. The class has no fields, so each call depends only on its arguments,
' UserSettings.Instance and the Ninject kernel.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.PowerPoint
Imports Ninject
Imports XlPictureAppearance = Microsoft.Office.Interop.Excel.XlPictureAppearance
Imports LorviLin.Engine.ExcelExport.Source
Imports LorviLin.Engine.ImportExcel.GoToLastExport
Imports LorviLin.Engine.ImportExcel.ExportedData
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.PowerPoint.ContextualMenu
Imports LorviLin.Engine.Tools
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Engine.Tools.UI.WPF.Toasters.ViewModels
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Config.LocalSettings
Namespace CrossAppMarshaling
    Public Class PptMethods
        Inherits LorviLinOleMarshalObject
        Implements IPptMethods

        Public Function ExposedIsRunningFromTests() As Boolean Implements IPptMethods.ExposedIsRunningFromTests
            Return InvokeExposedMethod(Function() Common.Config.EnvironmentDetector.IsRunningFromTests)
        End Function

        ''' <summary>
        ''' A Nothing snapshot selects the paste that has no existing shape to replace. Otherwise
        ''' ShapeSnapshot.GetSnapshotCopy converts the snapshot, just as SourceCopier converts the
        ''' source, before both are passed on with the target width and picture appearance.
        ''' </summary>
        Public Sub ExposedPasteImageInPptAndResize(source As Object, destSlide As Slide, destShapeSnapshot As Object, desiredWidth As Single, pictureAppearance As XlPictureAppearance) Implements IPptMethods.ExposedPasteImageInPptAndResize
            InvokeExposedMethod(
                Sub()
                    Dim s As IImportSource = SourceCopier.GetSourceCopy(source)
                    If destShapeSnapshot Is Nothing Then
                        s.PasteInPptAndResizeFromExcelNoDestShape(destSlide, desiredWidth, pictureAppearance)
                    Else
                        s.PasteInPptAndResizeFromExcel(destSlide, desiredWidth,
                                                       ExcelLinkContextualMenu.ShapeSnapshot.GetSnapshotCopy(destShapeSnapshot),
                                                       pictureAppearance)
                    End If
                End Sub)
        End Sub

        Public Sub ExposedPasteTableInPpt(source As Object, destinationSelection As Selection) Implements IPptMethods.ExposedPasteTableInPpt
            InvokeExposedMethod(
                Sub()
                    Dim s As IImportSource = SourceCopier.GetSourceCopy(source)
                    ' This assignment is an implicit narrowing conversion. A source that is not a
                    ' RangeContentSource raises InvalidCastException here and no table is pasted,
                    ' so only range sources reach PasteAsPowerPointTable.
                    Dim r As RangeContentSource = s
                    r.PasteAsPowerPointTable(destinationSelection)
                End Sub)
        End Sub

        ''' <summary>
        ''' Returns the Hyperlink created by the converted source, with the text, slide and picture
        ''' appearance passed through unchanged.
        ''' </summary>
        Public Function ExposedInsertHyperlinkInPpt(destTextRange As TextRange, destActiveSlide As Slide, text As String, source As Object, pictureAppearance As XlPictureAppearance) As Hyperlink Implements IPptMethods.ExposedInsertHyperlinkInPpt
            Return InvokeExposedMethod(Function()
                                           Dim s As IImportSource = SourceCopier.GetSourceCopy(source)
                                           Return s.InsertHyperlinkInPpt(destTextRange, destActiveSlide, text, pictureAppearance)
                                       End Function)
        End Function

        Public Function ExposedGetSelectedShape(sli As Slide) As Microsoft.Office.Interop.PowerPoint.Shape Implements IPptMethods.ExposedGetSelectedShape
            Return InvokeExposedMethod(Function() Tools.ToolsPpt.GetSelectedShape(sli))
        End Function

        ''' <summary>
        ''' Returns True once the target presentation is open and LastExportFocuser has been pointed
        ''' at the export identified by uid. Returns False if any step throws, including when
        ''' destination is not a PowerPointExportLastDestination.
        ''' </summary>
        Public Function GoToLastExport(destination As Object, uid As String, application As Application) As Boolean Implements IPptMethods.GoToLastExport
            Return InvokeExposedMethod(Function()
                                           ' Starts as Nothing so the Finally block can tell
                                           ' whether the Presentations collection was ever
                                           ' obtained. If the cast just below fails, there is
                                           ' nothing to release.
                                           Dim presentations As Presentations = Nothing
                                           Try
                                               Dim destinationLink As PowerPointExportLastDestination = destination
                                               Dim filePath As String = destinationLink.FilePath
                                               presentations = application.Presentations

                                               ' The file is opened, with a window, only when it is
                                               ' not already open, so an open presentation is
                                               ' reused rather than opened a second time before
                                               ' navigation.
                                               If Not presentations.IsOpen(filePath) Then
                                                   presentations.Open(filePath, WithWindow:=Microsoft.Office.Core.MsoTriState.msoTrue)
                                               End If

                                               LastExportFocuser.GoToLastExportInPowerPoint(presentations, filePath, destinationLink, uid)

                                               Return True
                                           Catch ex As Exception
                                               Return False
                                           Finally
                                               ' Runs on success and on failure alike, releasing
                                               ' this method's COM reference to the Presentations
                                               ' collection taken from the application.
                                               If presentations IsNot Nothing Then
                                                   Marshal.FinalReleaseComObject(presentations)
                                               End If
                                           End Try
                                       End Function)
        End Function

        Public Sub DisplayToaster(text As String) Implements IPptMethods.DisplayToaster
            InvokeExposedMethod(
                Sub()
                    ' The early return honours the user's earlier choice. The checkbox callback
                    ' below writes this same setting, so ticking the box suppresses every later
                    ' toaster from this method.
                    If UserSettings.Instance.HideXlsPptLinkCreationSuccessMsg Then
                        Return
                    End If

                    ' The toaster displayer is resolved from the shared Ninject kernel on each
                    ' call rather than held by the class.
                    Dim toasterDisplayer = NinjectHelpers.NinjectKernel.Get(Of IToasterDisplayer)
                    toasterDisplayer.Display(
                        New ToasterWithCheckBoxViewModel("", text, Messages.UpdateSuccessWindow.DoNotDisplayCheckBox,
                                                         Sub(isChecked)
                                                             UserSettings.Instance.HideXlsPptLinkCreationSuccessMsg =
                                                                 isChecked
                                                         End Sub))

                End Sub)
        End Sub

        Public Sub UpdateLinksInSelection() Implements IPptMethods.UpdateLinksInSelection
            InvokeExposedMethod(
                Sub()
                    ' When the license check fails, the refresh is skipped silently and the caller
                    ' is told nothing.
                    If Not LicensingSystem.CheckLicense() Then
                        Return
                    End If

                    Engine.PowerPoint.TryToUpdateData()
                End Sub)
        End Sub
    End Class

End Namespace
