' Extension methods that read PowerPoint's active window, presentation, slide and selection
' without letting COM failures escape, returning Nothing or False instead. They also list the open
' presentations that can still be queried and add helpers for custom task panes. The selection and
' slide getters build on TryGetActiveWindow, so they all treat an unusable window the same way.
Imports LorviLin.Common.Logging
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Core
Imports System.Runtime.InteropServices
Imports System.Windows.Automation
Imports Microsoft.Office.Tools.Ribbon
Imports Microsoft.Office.Tools


Namespace Tools.Extensions

Public Module PptApplicationExtension

#Region "Window"
    ''' <summary>
    ''' Try to get active window or return nothing 
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    <DebuggerNonUserCode()>
    Public Function TryGetActiveWindow(ByVal application As Application) As DocumentWindow
        Try
            Dim activeWindow As DocumentWindow = application.ActiveWindow
            ' Reading Caption checks that the window can answer calls. If it cannot, the exception
            ' is raised inside this Try and Nothing is returned instead of an unusable reference.
            Dim windowCaption = activeWindow.Caption
            Return activeWindow
        Catch
            ' If an add-ins manager is installed
            ' then trying to get ActiveWindow can crash in mscorlib
            ' So we catch the corresponding exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Try to get active presentation or return nothing 
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    <DebuggerNonUserCode()>
    Public Function TryGetActivePresentation(ByVal application As Application) As Presentation
        Try
            Return application.ActivePresentation
        Catch
            ' If an add-ins manager is installed
            ' then trying to get ActivePresentation can crash
            ' So we catch the corresponding exception
            Return Nothing
        End Try
    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function TryGetActiveSlide(ByVal application As Application) As Slide
        Try
            ' If there is no active window, the Nothing from TryGetActiveWindow makes .View throw.
            ' That lands in the same Catch, so the warning is logged for a missing window as well
            ' as for a view with no slide.
            Return TryGetActiveWindow(application).View.Slide
        Catch ex As Exception
            Log.Warning("View is not supported")
            Return Nothing
        End Try
    End Function

    <Runtime.CompilerServices.Extension()>
    <DebuggerNonUserCode()>
    Public Function IsActivePresentationProtected(ByVal application As Application) As Boolean
        Try
            Return application.ActivePresentation.IsProtected
        Catch
            ' Any failure, including having no active presentation, is reported as not protected.
            Return False
        End Try
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function PresentationsWithWindow(application As Application, Optional lazy As Boolean = False) As IEnumerable(Of Presentation)
        ' Where runs after the accessibility filter, so Windows is only read on presentations
        ' whose Name could be read.
        Return application.AccessiblePresentations(lazy).Where(Function(presentation) presentation.Windows.Count > 0)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function AccessiblePresentations(application As Application, Optional lazy As Boolean = False) As IEnumerable(Of Presentation)
        Dim presentationsCollection As Presentations = application.Presentations

        Dim presentations As IEnumerable(Of Presentation)

        ' The lazy path reads the live COM collection each time the result is enumerated. The
        ' eager path takes a snapshot of the items when this method is called.
        If lazy Then
            presentations = presentationsCollection.Cast(Of Presentation)()
        Else
            Dim presentationList As New List(Of Presentation)()
            Dim count As Integer = presentationsCollection.Count
            ' PowerPoint collections are indexed from 1, so the loop runs from 1 to Count. When
            ' Count is zero the loop body never runs.
            For i As Integer = 1 To count
                presentationList.Add(presentationsCollection(i))
            Next
            presentations = presentationList
        End If

        ' Where is deferred, so IsAccessible is called while the result is enumerated, not when
        ' this method returns.
        Return presentations.Where(AddressOf IsAccessible)
    End Function


    <Runtime.CompilerServices.Extension()>
    <DebuggerNonUserCode()>
    Public Function TryGetSelection(ByVal application As Application) As Selection
        ' Handles a null application before the extension call below would dereference it.
        If application Is Nothing Then
            Return Nothing
        End If

        Dim activeWindow As DocumentWindow = application.TryGetActiveWindow()
        If activeWindow Is Nothing Then
            Return Nothing
        End If

        Try
            Return activeWindow.Selection
        Catch e As Exception
            Return Nothing
        End Try

    End Function


    <Runtime.CompilerServices.Extension>
    <DebuggerNonUserCode()>
    Private Function IsAccessible(ByVal presentation As Presentation) As Boolean
        Try
            ' Reading Name is the whole check: any exception means the presentation cannot be
            ' used.
            Dim presentationName As String = presentation.Name
            ' NO CODE HERE : If presentation is accessible, 'Name'
            ' can be queried ok. Otherwise -- Exception.
            Return True
        Catch
            Return False
        End Try
    End Function

#End Region

    Public Sub GoToSlideMasterView(application As Application)
        Try
            ' Runs the built-in ribbon command by its control id. A failure is logged and not
            ' rethrown, so callers cannot tell whether the view changed.
            application.CommandBars.ExecuteMso("ViewSlideMasterView")
        Catch ex As Exception
            Log.Error("Could not go to master view", ex)
        End Try


    End Sub

#Region "Selections"

    Public Function TryGetSelectedShapes(application As Application) As ShapeRange
        Dim selection As Selection = application.TryGetSelection()

        ' OrElse skips reading Type when selection is Nothing. A selection of text or slides also
        ' returns Nothing.
        If selection Is Nothing OrElse selection.Type <> PpSelectionType.ppSelectionShapes Then
            Return Nothing
        End If

        Return selection.ShapeRange
    End Function

#End Region

End Module

Public Module CustomTaskPaneExtensions

    <Runtime.CompilerServices.Extension>
    Public Sub SetDpiIndependentWidth(ByVal pane As CustomTaskPane, ByVal width As Integer)
        TaskPaneWrapper.TaskPaneSizeAndPositionSetter.SetDpiIndependentWidth(pane, width)
    End Sub

    <Runtime.CompilerServices.Extension>
    Public Function NestedWPFHost(ByVal pane As CustomTaskPane) As System.Windows.Forms.Integration.ElementHost
        ' CType throws InvalidCastException if the pane's control is not a WPFHostForm.
        Return CType(pane.Control, Tools.UI.WPFHostForm).WPFHost
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function NestedWPFChild(Of T As Windows.UIElement)(ByVal pane As CustomTaskPane) As T
        ' The hosted child is returned as T, and this fails at run time if the child is of a
        ' different type.
        Return pane.NestedWPFHost().Child
    End Function

    ''' <summary>
    ''' A task is closed when the user clicked on the X
    ''' or the ribbon button to close it.
    ''' We want to reset it when it is closed.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function IsClosed(ByVal pane As CustomTaskPane) As Boolean
        Try
            ' A pane that has already been disposed throws when Visible is read, and it is treated
            ' as closed.
            Return Not pane.Visible
        Catch ex As ObjectDisposedException
            Return True
        End Try
    End Function

End Module
End Namespace
