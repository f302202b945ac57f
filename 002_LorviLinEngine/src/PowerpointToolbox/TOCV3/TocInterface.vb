' Static entry points for the table-of-contents commands in PowerPoint: refreshing it, inserting
' global TOC, section and subsection slides, opening the outline pane and the TOC edit form, and
' copying options between presentations. Most commands get the active TocController from
' TocControllerProvider and hand the real work to it. Insertion commands first resolve a slide
' position, where -1 means "just after the first selected slide". They then collect names and
' levels through a modal window and return early on cancel. Copy and paste share the static
' _storageOpt, so PasteOptions only succeeds after a CopyOptions call in the same process.
Imports System.Windows.Forms
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.UI
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.UI.Edition
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.UI.NewSectionWindow.View
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.UI.NewSectionWindow.ViewModel
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.UI.NewSubsectionWindow.View
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.UI.NewSubsectionWindow.ViewModel
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Stats.Tracking

Namespace PowerpointToolbox.TOCV3
Public NotInheritable Class TocInterface

    ''' <summary>
    ''' Holds options captured by CopyOptions and read by PasteOptions. It is shared by every
    ''' presentation and stays Nothing until the first copy.
    ''' </summary>
    Private Shared _storageOpt As TocContentOptions = Nothing

    ''' <summary>
    ''' Remembers the displayed slide before refreshing and reselects it afterwards in Finally, even
    ''' if the refresh throws. A failing Select is ignored, and NaR releases the slide reference in
    ''' every case.
    ''' </summary>
    Friend Shared Sub RefreshSlides()
        Dim slide As Microsoft.Office.Interop.PowerPoint.Slide = Nothing
        Try
            Dim docWin As Microsoft.Office.Interop.PowerPoint.DocumentWindow = Engine.PowerPoint.Application.ActiveWindow
            slide = ToolsPpt.GetDisplayedSlide(docWin)
            Dim controller As TocController = TocControllerProvider.GetActiveController(Nothing)
            ' This is the only refresh in this class whose fourth flag is True. The other callers
            ' pass False.
            controller.RefreshToc(False, True, True, True)
        Finally
            If slide IsNot Nothing Then
                Try
                    slide.Select()
                Catch ex As Exception
                End Try
            End If
            ToolsPpt.NaR(slide)
        End Try
    End Sub

    Friend Shared Sub InsertGlobalTocSlide()
        Dim controller As TocController = TocControllerProvider.GetActiveController(Nothing)
        Dim indexOneAfterFirstSelectedSlide As Integer = ToolsPpt.GetInsertionLocationAfterFirstSelectedSlide(Engine.PowerPoint.Application.ActiveWindow)
        ' -1 comes back when the current window or view has no usable selection, so the user is
        ' warned and nothing is inserted.
        If (indexOneAfterFirstSelectedSlide = -1) Then
            UserDialog.ShowMsgBox(Messages.PowerPoint.WrongPptView, MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.Exclamation, Messages.Instance.Common.TitleActionImpossible)
        Else
            controller.InsertGlobalTocSlide(indexOneAfterFirstSelectedSlide, True)
        End If
    End Sub


    ''' <summary>
    ''' Pass -1 to insert after the first selected slide; any other value is used as given.
    ''' </summary>
    Friend Shared Sub InsertSection(insertLocation As Integer)
        Dim controller As TocController = TocControllerProvider.GetActiveController(Nothing)
        ' ByRef call: insertLocation is overwritten here when it was -1, and it stays -1 if no
        ' position could be found.
        SearchInsertLocation(insertLocation)
        If insertLocation = -1 Then
            Return
        End If
        Dim newSectionWindowViewModel As NewSectionWindowViewModel = GetSectionsProperties()
        ' GetSectionsProperties returns Nothing on cancel, so the null-conditional check stops
        ' both a cancel and an empty section name.
        If String.IsNullOrEmpty(newSectionWindowViewModel?.SectionName) Then
            Return
        End If
        ' The extra section names are reversed and the main name is appended last, and every entry
        ' goes to the same insertLocation. Example: extra sections A, B and main name S give [B,
        ' A, S] and nbSectionsToInsert = 2. Only S is inserted with the final flag set to True.
        Dim cutTitle As List(Of String) = newSectionWindowViewModel.NewSections.Select(Function(ns) ns.Name).Reverse().ToList()
        cutTitle.Add(newSectionWindowViewModel.SectionName)
        ' Usage is tracked only when at least one extra section was entered besides the main name.
        If cutTitle.Count > 1 Then
            StatsTracker.TrackSingleAction(LorviLinActions.PPTTOCAddMultipleSections)
        End If
        Dim nbSectionsToInsert As Integer = cutTitle.Count - 1
        For i As Integer = 0 To nbSectionsToInsert
            controller.InsertSectionSlide(insertLocation, cutTitle(i), newSectionWindowViewModel.SectionIsNumbered, newSectionWindowViewModel.SectionIsAppendix, i = nbSectionsToInsert)
        Next
    End Sub

    ''' <summary>
    ''' The window writes into its view model, which is read after the modal display returns. The
    ''' displayer is resolved through Ninject rather than created directly.
    ''' </summary>
    Private Shared Function GetSectionsProperties() As NewSectionWindowViewModel
        Dim newSectionWindowViewModel As New NewSectionWindowViewModel(Messages.PowerPoint.Toc.TitleNewSection, Messages.PowerPoint.Toc.DefaultNewSectionName)
        Dim newSectionWindow As New NewSectionWindow(newSectionWindowViewModel)
        Dim modalWindowDisplayer As IModalWindowDisplayer = NinjectHelpers.NinjectKernel.[Get](Of IModalWindowDisplayer)()
        modalWindowDisplayer.DisplayModal(newSectionWindow)
        Return If(newSectionWindowViewModel.Canceled, Nothing, newSectionWindowViewModel)
    End Function

    Friend Shared Sub InsertSubSectionSlide(insertLocation As Integer)
        SearchInsertLocation(insertLocation)
        If insertLocation = -1 Then
            Return
        End If
        InsertSubSectionWithDivider(insertLocation)
    End Sub

    ''' <summary>
    ''' Does nothing when the caller supplied a real position. Otherwise it asks for the slot after
    ''' the first selected slide, and on failure it warns and leaves the value at -1 for the caller
    ''' to check.
    ''' </summary>
    Private Shared Sub SearchInsertLocation(ByRef insertLocation As Integer)
        If insertLocation = -1 Then
            Dim docWin As Microsoft.Office.Interop.PowerPoint.DocumentWindow = Engine.PowerPoint.Application.ActiveWindow
            insertLocation = ToolsPpt.GetInsertionLocationAfterFirstSelectedSlide(docWin)
            If insertLocation = -1 Then
                UserDialog.ShowMsgBox(Messages.PowerPoint.WrongPptView, MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.Exclamation, Messages.Instance.Common.TitleActionImpossible)
            End If
        End If
    End Sub

    Private Shared Sub InsertSubSectionWithDivider(slideIndex As Integer)
        Dim controller As TocController = TocControllerProvider.GetActiveController(Nothing)
        ' Options are reloaded from the presentation first, so SubSectionsHaveSlide reflects its
        ' current state before the check.
        controller.RetrieveOptionsAndTocShapesFromPresAndReinsertIfNecessary()
        ' When subsections have no divider slides, the user is pointed to the outline instead of
        ' getting an inserted slide.
        If Not controller.Toc.tocOptions.SubSectionsHaveSlide Then
            UserDialog.ShowMsgBox(Messages.PowerPoint.Toc.OpenOutlineToInsertSubSec, MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.Information, Messages.Instance.Common.TitleWarning)
            Return
        End If
        Dim properties As (subSectionName As String, subsectionLevel As Integer) = GetSubsectionProperties()
        ' An empty name means the dialog was canceled, since cancel returns (Nothing, 0).
        If String.IsNullOrEmpty(properties.subSectionName) Then
            Return
        End If
        controller.InsertSubSectionSlide(slideIndex, properties.subSectionName, properties.subsectionLevel, True)
        TrackSubSectionInsertion(properties)
    End Sub


    ''' <summary>
    ''' Called with an outline item. The controller is chosen from that item's presentation instead
    ''' of the active one.
    ''' </summary>
    Public Shared Sub InsertSubSectionWithoutDivider(presentationTocItem As IPresentationAsTocItem, slideItem As SlideAsTocItem)

        Dim controller As TocController = TocControllerProvider.GetActiveController(presentationTocItem.Pres)

        Dim properties As (subSectionName As String, subsectionLevel As Integer) = GetSubsectionProperties()
        If String.IsNullOrEmpty(properties.subSectionName) Then
            Return
        End If
        controller.InsertSubSectionWithoutDivider(presentationTocItem, slideItem, properties)
        TrackSubSectionInsertion(properties)
    End Sub

    Private Shared Sub TrackSubSectionInsertion(subSectionLevel As (subSectionName As String, subSectionLevel As Integer))
        ' Level 2 or deeper is tracked as a third-level insertion; level 1 is tracked as an
        ' ordinary subsection.
        Dim subSectionAction As LorviLinActions = If(subSectionLevel.subSectionLevel >= 2, LorviLinActions.PPTInsert3rdLevelSection, LorviLinActions.PPTInsertSubSection)
        StatsTracker.TrackSingleAction(subSectionAction)
    End Sub

    Private Shared Function GetSubsectionProperties() As (subSectionName As String, subSectionLevel As Integer)
        Dim controller As TocController = TocControllerProvider.GetActiveController(Nothing)
        ' Whether the dialog offers the deeper level depends on the TOC's custom algorithm
        ' options.
        Dim isThreeLevelTocAllowed As Boolean = ThreeLevelTocHelper.IsThreeLevelTocAllowed(controller.Toc.tocOptions.CustomAlgoOptions)
        Dim newSubsectionWindowViewModel As New NewSubsectionWindowViewModel(isThreeLevelTocAllowed, Messages.PowerPoint.Toc.TitleNewSubsection, Messages.PowerPoint.Toc.DefaultNewSubsectionName)
        Dim newSubsectionWindow As New NewSubsectionWindow(newSubsectionWindowViewModel)
        Dim modalWindowDisplayer As IModalWindowDisplayer = NinjectHelpers.NinjectKernel.Get(Of IModalWindowDisplayer)()
        modalWindowDisplayer.DisplayModal(newSubsectionWindow)
        If newSubsectionWindowViewModel.Canceled Then
            Return (Nothing, 0)
        End If
        ' The chosen level is 1 when the user marks the entry as a subsection and 2 otherwise.
        ' Cancel yields (Nothing, 0), so callers check for an empty name.
        Return (newSubsectionWindowViewModel.SubsectionName, If(newSubsectionWindowViewModel.IsSetAsASubsection, 1, 2))
    End Function

    Friend Shared Function OpenOutline(customPanes As Microsoft.Office.Tools.CustomTaskPaneCollection) As TaskPaneWrapper.CustomTaskPaneCollectionWrapper
        Try
            ' A failed refresh is swallowed so that the outline pane still opens.
            TocControllerProvider.GetActiveController(Nothing).RefreshToc(False, True, True, False)
        Catch
        End Try
        Return Navigation.NavigationForm.GetInstance.ShowLib(customPanes)
    End Function

    Friend Shared Sub TryOpenTocSettings()

        Try
            ' A refresh failure is logged and shown to the user, but the method carries on to open
            ' the settings.
            TocControllerProvider.GetActiveController(Nothing).RefreshToc(False, True, True, False)
        Catch ex As Exception
            Common.Logging.Log.Error($"{NameOf(TocInterface)} {NameOf(TryOpenTocSettings)}", ex)
            UserDialog.ShowMsgBox(ex.Message, MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.Exclamation, Messages.Instance.Common.TitleError)
        End Try

        ' With no edit form yet, the task pane is hidden and a new form is shown. Otherwise the
        ' existing form is resumed through ResumeTocCustomization.
        If Not TocEditForm.ExistsInstance Then
            Navigation.NavigationForm.GetInstance.HideTaskPane(True)
            TocEditForm.GetInstance.ShowDialogForLorviLin()
        Else
            ResumeTocCustomization()
        End If

    End Sub

    Friend Shared Sub ResumeTocCustomization()
        ' Nothing to resume if no form exists or it holds no controller.
        If Not TocEditForm.ExistsInstance OrElse TocEditForm.GetInstance.ControllerUnderEdition Is Nothing Then
            Return
        End If
        Try
            ' Brings the presentation under edition to the front before the refresh below, which
            ' asks for the active controller. If activation throws, the form is disposed and
            ' nothing is shown.
            TocEditForm.GetInstance.ControllerUnderEdition.Toc.Pres.Windows(1).Activate()
        Catch ex As Exception
            Common.Logging.Log.Error($"{NameOf(TocInterface)} {NameOf(ResumeTocCustomization)}", ex)
            TocEditForm.DisposeInstance()
            Return
        End Try
        ' The first flag is True only in this refresh, which is the one that reopens the edit
        ' form.
        TocControllerProvider.GetActiveController(Nothing).RefreshToc(True, True, True, False)
        ' The task pane is shown again here, while TryOpenTocSettings hides it before opening a
        ' new form.
        Navigation.NavigationForm.GetInstance.HideTaskPane(False)
        Dim form As Form = TocEditForm.GetInstance
        form.ShowDialogForLorviLin()
    End Sub

    Friend Shared Sub CopyOptions()
        ' The storage is created lazily on the first copy and then reused, so each copy overwrites
        ' the previous one.
        If _storageOpt Is Nothing Then _storageOpt = New TocContentOptions
        Dim controller As TocController = TocControllerProvider.GetActiveController(Nothing)

        ' The TOC is refreshed so the copied values come from the presentation's current options.
        ' The eight fields below are the only ones transferred.
        controller.RefreshToc(False, True, True, False)
        With controller.Toc.tocOptions
            _storageOpt.AllowDuplicateTitleSlides = .AllowDuplicateTitleSlides
            _storageOpt.NumberingOption = .NumberingOption
            _storageOpt.NumberingOptionForAppendix = .NumberingOptionForAppendix
            _storageOpt.SectionSlideOptions = .SectionSlideOptions
            _storageOpt.ShowEmptySlideTitles = .ShowEmptySlideTitles
            _storageOpt.SubSectionsCanHaveSlide = .SubSectionsCanHaveSlide
            _storageOpt.SubSectionSlideOptions = .SubSectionSlideOptions
            _storageOpt.TocSlidesOptions = .TocSlidesOptions
        End With
        UserDialog.ShowMsgBox("Copy successful", MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.Information, "Table of contents options")
    End Sub

    Friend Shared Sub PasteOptions()
        ' Refuses to paste before any copy, since _storageOpt would still be Nothing.
        If _storageOpt Is Nothing Then UserDialog.ShowMsgBox("No options in memory. Please copy options from a presentation.") : Return
        Dim controller As TocController = TocControllerProvider.GetActiveController(Nothing)
        ' The refresh runs before the assignments, so the pasted values are written onto freshly
        ' loaded options.
        controller.RefreshToc(False, True, True, False)
        With controller.Toc.tocOptions
            .AllowDuplicateTitleSlides = _storageOpt.AllowDuplicateTitleSlides
            .NumberingOption = _storageOpt.NumberingOption
            .NumberingOptionForAppendix = _storageOpt.NumberingOptionForAppendix
            .SectionSlideOptions = _storageOpt.SectionSlideOptions
            .ShowEmptySlideTitles = _storageOpt.ShowEmptySlideTitles
            .SubSectionsCanHaveSlide = _storageOpt.SubSectionsCanHaveSlide
            .SubSectionSlideOptions = _storageOpt.SubSectionSlideOptions
            .TocSlidesOptions = _storageOpt.TocSlidesOptions
        End With
        UserDialog.ShowMsgBox("Options successfully pasted.", MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.Information, "Table of contents options")
    End Sub

End Class
End Namespace
