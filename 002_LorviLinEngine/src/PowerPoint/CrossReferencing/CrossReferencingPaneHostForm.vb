' Lazily builds one shared cross-referencing task pane. On the first ShowPane call it creates a
' TOC provider, a pane view model over that provider and a WPF Pane view, hosts the view in a new
' instance of this form, and wraps the form in a task pane wrapper with a fixed DPI-independent
' width. Later calls reuse the shared wrapper and only make it visible again. CurrentPane reports
' the control of the pane in the active window.
Imports LorviLin.Engine.PowerPoint.CrossReferencing.ViewModels
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Views
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeApplication
Imports LorviLin.Engine.Tools.TaskPaneWrapper
Imports LorviLin.Engine.Tools.UI

Namespace PowerPoint.CrossReferencing
<Global.System.Reflection.Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
Class CrossReferencingPaneHostForm
  Inherits WPFHostForm
  Implements IPaneHost

  Private Const PaneWidth As Integer = 430
  ''' <summary>
  ''' All state is Shared, so every caller of ShowPane gets the same form, view model and wrapper.
  ''' </summary>
  Private Shared _instance As CrossReferencingPaneHostForm

  Private Shared WithEvents _customTaskPaneCollectionWrapper As CustomTaskPaneCollectionWrapper
  Private Shared _outlineViewModel As PaneViewModel

  Public ReadOnly Property CurrentPane As System.Windows.Forms.UserControl Implements IPaneHost.CurrentPane
    Get
      ' Returns Nothing when the active window has no pane.
      Return _customTaskPaneCollectionWrapper.ActiveWindowPane?.Control
    End Get
  End Property

  Public Shared Function ShowPane(application As IOfficeApplication, customPanes As Microsoft.Office.Tools.CustomTaskPaneCollection) As CustomTaskPaneCollectionWrapper
    ' Only the first call builds the pane; any later call just reuses the wrapper.
    If (_customTaskPaneCollectionWrapper Is Nothing) Then
      InitializeTaskPaneWrapper(application, customPanes)
    End If

    _customTaskPaneCollectionWrapper.Visible = True
    Return _customTaskPaneCollectionWrapper
  End Function

  Private Shared Sub InitializeTaskPaneWrapper(application As IOfficeApplication, customPanes As Microsoft.Office.Tools.CustomTaskPaneCollection)
    Dim tocProvider = New TocProvider()
    _outlineViewModel = New PaneViewModel(tocProvider)
    Dim panel = New Pane(_outlineViewModel)

    _instance = New CrossReferencingPaneHostForm()
    _instance.WPFHost.Child = panel
    Try
      ' A failure while constructing the wrapper is passed to the engine's exception handler with
      ' this context text.
      _customTaskPaneCollectionWrapper = New CustomTaskPaneCollectionWrapper(application, customPanes, _instance, Global.LorviLin.Common.Language.Messages.CrossReferencing.CrossReferencingPaneTitle)
    Catch ex As Exception
      Engine.Instance.HandleException(ex, "Cross-reference pane host form", True, Nothing)
    End Try

    _customTaskPaneCollectionWrapper.SetDpiIndependentWidth(PaneWidth)
  End Sub

End Class
End Namespace
