' Hosts the slide converter's WPF panes in PowerPoint custom task panes, keeping one pane per
' document window in a shared dictionary. ShowPane reuses or creates the source pane for the
' active window. LaunchDestinationPane takes a migration report and pairs the source slides'
' layouts with target layouts from saved preferences. It then replaces any pane on the destination
' window with a DestinationPane, shows it, and hides the source presentation's pane.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Tools
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.SlideConverter.Converters
Imports LorviLin.Engine.PowerPoint.SlideConverter.Converters.DifferentPresentations
Imports LorviLin.Engine.PowerPoint.SlideConverter.Models
Imports LorviLin.Engine.PowerPoint.SlideConverter.MigrationOperations
Imports LorviLin.Engine.PowerPoint.SlideConverter.Tools
Imports LorviLin.Engine.PowerPoint.SlideConverter.UI.Destination.XAML
Imports LorviLin.Engine.PowerPoint.SlideConverter.UI.Source.XAML
Imports LorviLin.Engine.PowerPoint.SlideConverter.UI.Source.ViewModels
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI

Namespace PowerPoint.SlideConverter.UI
    <System.Reflection.Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
    Public Class SlideConverterPaneHostForm
        Inherits SimplePptPaneHostFormBase

        Private Const CustomTaskPaneWidth As Integer = 390
        ''' <summary>
        ''' Shared across all calls, this maps each document window to its registered task pane and
        ''' is the lookup used to reuse, remove or hide panes.
        ''' </summary>
        Private Shared ReadOnly Panes As New Dictionary(Of DocumentWindow, CustomTaskPane)

        Public Shared Sub ShowPane(slideConverterPaneViewModel As SlideConverterPaneViewModel)
            ClearPanesAndGarbageCollect(Panes)
            Dim application = Engine.PowerPoint.Application
            Dim window = application.ActiveWindow
            ' An existing pane for the active window is reused, and only when none is registered
            ' is a new SlideConverterPane hosted at CustomTaskPaneWidth and added.
            Dim customTaskPane = TryGetPane(Panes, window)

            If customTaskPane Is Nothing Then
                Dim slideConverterPane = CreateSlideConverterPane(slideConverterPaneViewModel)
                Dim slideConverterPaneHostForm = CreateHost(slideConverterPane)
                customTaskPane = slideConverterPaneHostForm.AddPane(Panes, window, CustomTaskPaneWidth, Messages.PowerPoint.SlideConverter.Title)
            End If
            customTaskPane.Visible = True
        End Sub

        Private Shared Sub HidePane(pane As CustomTaskPane)
            ' All errors are swallowed, so hiding never stops the caller, and updates are stopped
            ' only when the hosted child is a SlideConverterPane.
            Try
                pane.Visible = False

                Dim host As Windows.UIElement = pane.NestedWPFHost().Child

                Dim slideConverterPane = TryCast(host, SlideConverterPane)
                If slideConverterPane IsNot Nothing Then
                    slideConverterPane.ViewModel.StopUpdating()
                End If
            Catch
                '' ignore any error
            End Try
        End Sub

        Public Shared Sub LaunchDestinationPane(report As MigrationBetweenPresentationsReport)
            ' The destination presentation lookup runs before the Try, so a missing presentation
            ' raises ErrorMessageException to the caller instead of reaching HandleException.
            DoEvents()

            '' get destination presentation
            Dim destinationPres = GetPresentationOrThrow(report.DestinationFullName)

            '' get the selected window if there are multiple windows
            Dim destinationWindow = destinationPres.Windows(1)


            Dim layoutConversionPreferenceRepository As New SerializedLayoutConversionPreferenceRepository()

            Dim targetLayouts As List(Of CustomLayout) = destinationPres.LayoutsList(False)

            ' Any pane already on the destination window is removed so the new DestinationPane
            ' replaces it rather than sitting beside it.
            Dim cst = TryGetPane(Panes, destinationWindow)
            If cst IsNot Nothing Then
                RemovePane(Panes, cst)
            End If

            Try

                Dim sourceSlides = GetSlidesFromSlidesID(destinationPres.Application, report.SourceFullName, report.SourceSlidesID)

                ' Agenda, section and subsection divider slides are skipped, and slides sharing a
                ' layout FullName collapse into one LayoutModel: three slides on layouts A, A and
                ' B give two source layouts.
                Dim sourceLayouts = sourceSlides.OfType(Of Slide).Where(Function(slide) Not slide.IsAgendaSlideOrSectionOrSubsectionDivider()).Select(Function(slide) New LayoutModel(slide.CustomLayout)).DistinctBy(Function(sourceLayout) sourceLayout.FullName).ToList()

                Dim sourceAndTargetLayouts As List(Of LayoutConversionModel) = sourceLayouts.Select(
                Function(sourceLayout)
                    Dim targetLayout = GetTargetLayout(sourceLayout, targetLayouts, layoutConversionPreferenceRepository)

                    Return New LayoutConversionModel(sourceLayout, targetLayout)
                End Function).ToList()


                ' Previews are loaded from the source presentation, the one holding the source
                ' layouts, not from the destination.
                Dim previewLoader As LayoutsPreviewLoader = CreatePreviewLoader(report.GetSourcePresentation(destinationPres.Application), sourceLayouts)

                Dim model = New DestinationPaneModel(destinationPres, sourceAndTargetLayouts, previewLoader, New SlideConverterReRunner(destinationPres, report, New SerializedMigrationOperationSequenceProvider(), New SlideConverterFactory(New MigrationOperationFactory(New ParagraphStyleConversionFactory(), New ClosestLayoutFinder()))), layoutConversionPreferenceRepository)

                Dim slideConverterPaneHostForm = CreateHost(New DestinationPane(model))

                Dim destinationPane As CustomTaskPane = slideConverterPaneHostForm.AddPane(Panes, destinationWindow, CustomTaskPaneWidth, Messages.PowerPoint.SlideConverter.Title)

                destinationPane.Visible = True

                ' This runs after the destination pane is shown. First throws if no pane is
                ' registered for a window of the source presentation, and that exception goes to
                ' HandleException like any other in this block.
                HidePane(Panes.First(Function(pair) pair.Key.Presentation.FullName = report.SourceFullName).Value)
            Catch ex As Exception
                Engine.Instance.HandleException(ex, "SlideConverter", True, Nothing)
            End Try
        End Sub

        Private Shared Function GetTargetLayout(sourceLayout As LayoutModel, targetLayouts As List(Of CustomLayout), layoutConversionPreferenceRepository As SerializedLayoutConversionPreferenceRepository) As LayoutModel
            ' First throws when no target layout's FullName equals the saved preference for this
            ' source layout, and LaunchDestinationPane's Try then reports it. The preference is
            ' looked up again for each candidate layout tested.
            Dim matchingLayout As CustomLayout = targetLayouts.First(
            Function(destination)
                Dim targetLayout = layoutConversionPreferenceRepository.GetPreferedTargetLayoutFullName(sourceLayout.FullName)
                Return destination.FullName = targetLayout
            End Function)

            Return New LayoutModel(matchingLayout)
        End Function

        Public Overloads Shared Function TryGetPane(window As DocumentWindow) As CustomTaskPane
            Return TryGetPane(Panes, window)
        End Function


        Private Shared Sub DoEvents()
            Engine.Instance.DoEvents(True)
        End Sub

        Private Shared Function CreateHost(uiElement As System.Windows.UIElement) As SlideConverterPaneHostForm
            ' Each call makes a new host form whose WPF child is the given element.
            Dim host As New SlideConverterPaneHostForm()
            host.WPFHost.Child = uiElement
            Return host
        End Function

        Private Shared Function GetPresentationOrThrow(presentationName As String) As Presentation
            ' Matches on FullName among the presentations from PresentationsWithWindow(False), and
            ' no match throws ErrorMessageException with the NoPresentationFound message.
            Dim presentation As Presentation = Engine.PowerPoint.Application.PresentationsWithWindow(False).FirstOrDefault(CType(Function(pres) pres.FullName = presentationName, Func(Of Presentation, Boolean)))
            If presentation Is Nothing Then
                Throw New ErrorMessageException(Messages.PowerPoint.SlideConverter.NoPresentationFound)
            End If
            Return presentation
        End Function

        Private Shared Function CreateSlideConverterPane(slideConverterPaneViewModel As SlideConverterPaneViewModel) As SlideConverterPane
            Return New SlideConverterPane(slideConverterPaneViewModel)
        End Function

        Private Shared Function GetSlidesFromSlidesID(app As Application, presFullName As String, slideIds As Integer()) As List(Of Slide)
            Dim allPres As IEnumerable(Of Presentation) = app.PresentationsWithWindow(True)
            ' First throws if the source presentation is not found. The result keeps SlideList
            ' order, and IDs with no matching slide are dropped.
            Dim sourcePres As Presentation = allPres.First(Function(pres) pres.FullName = presFullName)
            Dim s = sourcePres.SlideList().Where(Function(slide) slideIds.Contains(slide.SlideID)).ToList()
            Return s
        End Function

        ''' <summary>
        ''' Uses presentation which contains the custome layouts
        ''' </summary>
        ''' <param name="presentation"></param>
        ''' <param name="layouts"></param>
        ''' <returns></returns>
        Private Shared Function CreatePreviewLoader(presentation As Presentation, layouts As List(Of LayoutModel)) As LayoutsPreviewLoader
            ' The list runs parallel to layouts: entry i is FindCustomLayoutOrNothing's result for
            ' layout i in the given presentation.
            Dim destinationCustomLayouts = layouts.Select(Function(layout) layout.FindCustomLayoutOrNothing(presentation)).ToList
            Dim previewLoader As New LayoutsPreviewLoader(presentation, destinationCustomLayouts)
            Return previewLoader
        End Function

    End Class
End Namespace
