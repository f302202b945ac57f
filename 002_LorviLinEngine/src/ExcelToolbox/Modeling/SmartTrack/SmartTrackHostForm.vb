' Puts the SmartTrack precedent and dependent panes into Excel custom task panes. All state is
' shared, so a session has at most one of each. The pane view models are created lazily on first
' access. A pane's task-pane wrapper is created on the first TogglePanes call for its mode,
' together with a new host form whose WPF host shows that pane. The wrapper's VisibilityChanged
' event is wired to the pane. TogglePanes reloads the requested pane's tree and shows it, hiding
' the other pane if the requested one was not yet visible. Pane returns whichever pane is visible,
' and the focus helpers act through it.
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools
Imports Microsoft.Office.Tools

Namespace ExcelToolbox.Modeling.SmartTrack
<Reflection.Obfuscation(Feature:="default", Exclude:=True, ApplyToMembers:=False)>
Public Class SmartTrackHostForm
    Inherits Tools.UI.WPFHostForm

#Region "Static/Public Panes"
    Private Shared WithEvents _myPrecedentPaneWrapper As SmartTrackTaskPaneWrapper
    Private Shared WithEvents _myDependentPaneWrapper As SmartTrackTaskPaneWrapper

    Private Shared _precedentPane As Pane
    Private Shared _dependentPane As Pane
    ''' <summary>
    ''' False until the first TogglePanes; SetLastAuditedCellAsNotAvailable sets it back, so the
    ''' next toggle ignores auditLastCell.
    ''' </summary>
    Private Shared _hasBeenUsedInThisSession As Boolean = False
    Private Shared _lastUsedForPrecedents As Boolean = False

    Private Shared ReadOnly Property DependentPaneVisible As Boolean
        Get
            Return _myDependentPaneWrapper IsNot Nothing AndAlso _myDependentPaneWrapper.Visible
        End Get
    End Property

    Private Shared ReadOnly Property PrecedentPaneVisible As Boolean
        Get
            Return _myPrecedentPaneWrapper IsNot Nothing AndAlso _myPrecedentPaneWrapper.Visible
        End Get
    End Property

    Private Shared ReadOnly Property PrecedentPane As Pane
        Get
            If _precedentPane Is Nothing Then _precedentPane = New Pane(
                New PrecedentPaneViewModel,
                 Language.Messages.Instance.Excel.Modeling.SmartTrack.PrecedentTaskPaneTitle)
            Return _precedentPane
        End Get
    End Property

    Private Shared ReadOnly Property DependentPane As Pane
        Get
            If _dependentPane Is Nothing Then _dependentPane = New Pane(
                        New DependentPaneViewModel,
                         Language.Messages.Instance.Excel.Modeling.SmartTrack.DependentTaskPaneTitle)

            Return _dependentPane
        End Get
    End Property

    ''' <summary>
    ''' Checks the precedent pane first, so it wins if both are visible; returns Nothing when
    ''' neither is.
    ''' </summary>
    Public Shared ReadOnly Property Pane As Pane
        Get
            If PrecedentPaneVisible Then
                Return PrecedentPane
            ElseIf DependentPaneVisible Then
                Return DependentPane
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Shared ReadOnly Property HasBeenUsedInThisSession As Boolean
        Get
            Return _hasBeenUsedInThisSession
        End Get
    End Property

    Public Shared Sub SetLastAuditedCellAsNotAvailable()
        _hasBeenUsedInThisSession = False
    End Sub

    Public Shared ReadOnly Property LastUsedForPrecedents As Boolean
        Get
            Return _lastUsedForPrecedents
        End Get
    End Property
#End Region

    Public Shared Sub TogglePanes(ByVal precedentMode As Boolean, auditLastCell As Boolean, customPanes As CustomTaskPaneCollection)
        ' A request to audit the last cell is honoured only after an earlier toggle that has not
        ' been reset since.
        If Not _hasBeenUsedInThisSession Then auditLastCell = False
        _hasBeenUsedInThisSession = True
        _lastUsedForPrecedents = precedentMode

        If precedentMode Then
            If _myPrecedentPaneWrapper Is Nothing Then _myPrecedentPaneWrapper = CreatePanel(PrecedentPane, customPanes)
            ' Passing DependentPane here creates the other pane view model even if it is never
            ' shown, while its wrapper may still be Nothing, which the private overload checks.
            TogglePanes(PrecedentPane, _myPrecedentPaneWrapper, DependentPane, _myDependentPaneWrapper, auditLastCell)
        Else
            If _myDependentPaneWrapper Is Nothing Then _myDependentPaneWrapper = CreatePanel(DependentPane, customPanes)
            TogglePanes(DependentPane, _myDependentPaneWrapper, PrecedentPane, _myPrecedentPaneWrapper, auditLastCell)
        End If
    End Sub

    Private Shared Sub TogglePanes(mainPane As Pane, mainPaneWrapper As SmartTrackTaskPaneWrapper, otherPane As Pane, otherPaneWrapper As SmartTrackTaskPaneWrapper, auditLastCell As Boolean)
        If Not mainPaneWrapper.Visible Then
            ' The other pane is hidden only when the main pane is not already visible; toggling an
            ' already visible pane just reloads its tree.
            If otherPaneWrapper IsNot Nothing AndAlso otherPaneWrapper.Visible AndAlso otherPane IsNot Nothing Then otherPaneWrapper.Visible = False
        End If

        ' The tree is loaded before the wrapper is made visible.
        mainPane.LoadTree(auditLastCell)
        mainPaneWrapper.Visible = True
    End Sub

    Private Shared Function CreatePanel(ByVal smartTrackPane As Pane, customPanes As CustomTaskPaneCollection) As SmartTrackTaskPaneWrapper
        Log.Info("Create Excel Smart Track Panel")
        Dim host = New SmartTrackHostForm
        ' Each wrapper gets its own host form, and the form's WPF host shows the shared pane
        ' instance.
        host.WPFHost.Child = smartTrackPane
        Dim paneWrapper = New SmartTrackTaskPaneWrapper(Engine.Excel.Application, customPanes, host, smartTrackPane.Title)
        ' The handler is bound to this specific pane, so each wrapper's visibility changes reach
        ' only its own pane.
        AddHandler paneWrapper.VisibilityChanged, AddressOf smartTrackPane.VisibilityChanged
        Return paneWrapper
    End Function

    Public Shared Sub Close()
        If DependentPaneVisible Then _myDependentPaneWrapper.Visible = False
        If PrecedentPaneVisible Then _myPrecedentPaneWrapper.Visible = False
    End Sub

    <DebuggerNonUserCode>
    Private Shared Sub FocusTreeview()
        Try
            ' Pane is Nothing when no pane is visible; the empty Catch absorbs that and any
            ' failure to focus, so focusing never throws to callers.
            System.Windows.Input.Keyboard.Focus(Pane.TreeView)
        Catch
        End Try
    End Sub

    'Idea from: https://social.msdn.microsoft.com/Forums/vstudio/en-US/cb60be86-5e5f-4a48-8ad4-dce48abdee39/wpf-how-do-i-force-keyboard-focus
    Public Shared Sub ForceTreeViewFocus()
        ' Focus is first moved to the Excel spreadsheet and only then to the tree view.
        Helpers.ExcelHelper.SetFocusToExcelSpreadsheet()
        FocusTreeview()
    End Sub
End Class
End Namespace
