' Hosts the outline pane through shared fields that hold one host form, one task-pane wrapper and
' one view model. These are built lazily on the first ShowPane call. Building them wires a
' TocProvider into a NewOutlinePaneViewModel, places the WPF NewOutlinePane inside the host form,
' and hands the form to the task-pane wrapper with a localized title before setting the pane's
' width. Later calls only make the wrapper visible. CurrentPane reports the control of the active
' window's pane, or Nothing when that window has no pane.
Imports System.Reflection
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeApplication
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands


Namespace PowerPoint.NewOutline
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=False)>
    Friend Class NewOutlinePaneHostForm
        Inherits WPFHostForm
        Implements LorviLin.Engine.Tools.UI.IPaneHost

        ''' <summary>
        ''' Width handed once to SetDpiIndependentWidth, when the wrapper is created.
        ''' </summary>
        Private Const PaneWidth As Integer = 430

        ''' <summary>
        ''' Shared by every caller; a non-Nothing wrapper field is what marks the pane as already
        ''' built.
        ''' </summary>
        Private Shared _instance As NewOutlinePaneHostForm
        Private Shared WithEvents _customTaskPaneCollectionWrapper As Tools.TaskPaneWrapper.CustomTaskPaneCollectionWrapper
        Private Shared _newOutlinePaneViewModel As NewOutlinePaneViewModel

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        Public ReadOnly Property CurrentPane As Windows.Forms.UserControl Implements IPaneHost.CurrentPane
            Get
                ' The null-conditional operator yields Nothing when the active window has no pane.
                Return _customTaskPaneCollectionWrapper.ActiveWindowPane?.Control
            End Get
        End Property
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

        Public Shared Function ShowPane(application As Tools.OfficeWrapper.OfficeApplication.IOfficeApplication, customPanes As Microsoft.Office.Tools.CustomTaskPaneCollection) As LorviLin.Engine.Tools.TaskPaneWrapper.CustomTaskPaneCollectionWrapper
            ' Only a call that finds no wrapper builds the pane; otherwise the existing wrapper is
            ' reused and just shown again.
            If _customTaskPaneCollectionWrapper Is Nothing Then
                InitializeTaskPaneWrapper(application, customPanes)
            End If

            _customTaskPaneCollectionWrapper.Visible = True

            Return _customTaskPaneCollectionWrapper
        End Function

        Private Shared Sub InitializeTaskPaneWrapper(
            application As Tools.OfficeWrapper.OfficeApplication.IOfficeApplication,
            customPanes As Microsoft.Office.Tools.CustomTaskPaneCollection)

            Dim tocProvider As New TocProvider
            _newOutlinePaneViewModel = New NewOutlinePaneViewModel(tocProvider)
            Dim paneControl As New NewOutlinePane(_newOutlinePaneViewModel)

            _instance = New NewOutlinePaneHostForm()
            _instance.WPFHost.Child = paneControl
            Try
                _customTaskPaneCollectionWrapper = New Tools.TaskPaneWrapper.CustomTaskPaneCollectionWrapper(
                    application,
                    customPanes,
                    _instance,
                    Messages.NewOutline.PaneTitle)
            Catch ex As Exception
                ' Errors while creating the wrapper go to the engine's exception handler instead
                ' of propagating to ShowPane's caller.
                Engine.Instance.HandleException(ex, "Outline pane host form", True, Nothing)
            End Try

            _customTaskPaneCollectionWrapper.SetDpiIndependentWidth(PaneWidth)
        End Sub

    End Class
End Namespace
