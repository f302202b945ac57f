' Exposes the section-divider toggle as a Boolean user option that reads and writes
' TocOptions.SectionsHaveSlide. Setting it runs a chain of agenda operations, each passed through
' ExecuteWithDoEventsAfter and all sharing one ThreadDispatcher built on the engine's main-thread
' dispatcher. Which chain runs depends on the new value and on the hidden-slide pagination
' setting, and the paginationVisible flag given at construction is used only when the option is
' switched off.
Imports LorviLin.Common
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.Operations
Imports LorviLin.Engine.Tools.Async

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.UserLevel
Friend Class DisplaySectionDividers
    Inherits UserTocOptionViewModelBase

    Private ReadOnly _paginationVisible As Boolean

    Public Sub New(updateCommand As IValueUpdateCommand(Of Boolean), tocController As PowerpointToolbox.TOCV3.TocController, paginationVisible As Boolean)
        MyBase.New(updateCommand, tocController)
        _paginationVisible = paginationVisible
    End Sub

    Public Overrides ReadOnly Property ToolTip As String = Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplaySectionDividers

    Public Overrides ReadOnly Property Description As String = Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplayDividers

    Public Overrides ReadOnly Property IsAvailable As Boolean = True

    Protected Overrides Function InnerGetValue() As Boolean
        Return TocOptions.SectionsHaveSlide
    End Function

    Protected Overrides Sub InnerSetValue(newValue As Boolean)
        TocOptions.SectionsHaveSlide = newValue

        ' One dispatcher is created per change and handed to every operation in the chain below.
        Dim threadDispatcher As ThreadDispatcher = New ThreadDispatcher(Engine.Instance.MainThreadDispatcher)

        If newValue = False Then  'show slide number
            ' Turning dividers off copies the construction-time flag into the hidden-slide
            ' setting, so with paginationVisible True hidden slides stop being counted and with
            ' False they are counted again.
            TocOptions.UserPresentationOptions.DoNotCountHiddenSlidesInPagination = _paginationVisible

            RefreshAgendaTreeAndUpdateDividersVisibility(threadDispatcher)

            ExecuteWithDoEventsAfter(New UpdatePagination(TocController), threadDispatcher)
        Else
            'Hidden slides should not be counted 
            If (TocOptions.UserPresentationOptions.DoNotCountHiddenSlidesInPagination = False) Then
                ' Hidden slides are already counted here, so only the tree and divider visibility
                ' are refreshed and pagination is left alone.
                RefreshAgendaTreeAndUpdateDividersVisibility(threadDispatcher)
            Else
                ' Full rebuild order: tree, agenda slides, section dividers, optional subsection
                ' dividers, visibility, and pagination last, after all divider slides have been
                ' refreshed.
                ExecuteWithDoEventsAfter(New Operations.RefreshAgendaTree(TocController.Toc, TocController.TocAlgo), threadDispatcher)
                ExecuteWithDoEventsAfter(New Operations.RefreshAgendaGlobalSlides(TocController.TocAlgo, TocController.CurrentTocShapes.ShapesForTocSlide, True, True), threadDispatcher)

                ExecuteWithDoEventsAfter(New RefreshSectionDividers(TocController.TocAlgo, TocController.CurrentTocShapes.ShapesForSectionDivider, True, True), threadDispatcher)
                ' Subsection dividers are refreshed only when that option is on.
                If TocController.Toc.tocOptions.SubSectionsHaveSlide Then ExecuteWithDoEventsAfter(New RefreshSubSectionDividers(TocController.TocAlgo, TocController.CurrentTocShapes.ShapesForSubSectionDivider, True, True), threadDispatcher)
                ExecuteWithDoEventsAfter(New UpdateDividersVisibility(TocController.Toc), threadDispatcher)

                ExecuteWithDoEventsAfter(New UpdatePagination(TocController), threadDispatcher)
            End If
        End If
    End Sub

    Private Sub RefreshAgendaTreeAndUpdateDividersVisibility(threadDispatcher As ThreadDispatcher)
        ExecuteWithDoEventsAfter(New Operations.RefreshAgendaTree(TocController.Toc, TocController.TocAlgo), threadDispatcher)
        ExecuteWithDoEventsAfter(New UpdateDividersVisibility(TocController.Toc), threadDispatcher)
    End Sub

    ''' <summary>
    ''' Wraps the operation in a WithDoEventsAfter decorator tied to the controller and runs it at
    ''' once, passing Nothing as the second Execute argument.
    ''' </summary>
    Private Sub ExecuteWithDoEventsAfter(operation As IAgendaOperation, threadDispatcher As IThreadDispatcher)
        Call New Refresh.Decorators.WithDoEventsAfter(operation, TocController).Execute(threadDispatcher, Nothing)
    End Sub
End Class
End Namespace
