' Adapts the custom task pane wrapper so SmartTrack panes keep their size and dock position in
' user settings, through the shared PaneSizeAndPosition instance. Each SetSizeAndPosition call
' saves the resulting geometry. Closing a document, deactivating a window and hiding the pane also
' save it. Showing the pane loads the saved geometry, first creating a pane for the active window
' if none exists. PaneSizeAndPosition writes to the settings only when width, height or dock
' position actually changed.
Imports Microsoft.Office.Tools
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.Tools.TaskPaneWrapper

Namespace ExcelToolbox.Modeling.SmartTrack
Partial Public Class SmartTrackTaskPaneWrapper
    Inherits CustomTaskPaneCollectionWrapper

    Protected Overrides ReadOnly Property DockPositionRestrict As Microsoft.Office.Core.MsoCTPDockPositionRestrict
    Public ReadOnly Property PaneSizeAndPosition As PaneSizeAndPosition
        Get
            ' Read from UserSettings on each access, so all wrappers share one saved geometry.
            Return LorviLin.Engine.ExcelToolbox.Modeling.SmartTrack.PaneSizeAndPosition.Instance
        End Get
    End Property
    Protected Overrides Sub TransferSizeAndPosition(oldPane As CustomTaskPane, newPane As CustomTaskPane)
        ' A pane with no predecessor gets the saved geometry; otherwise the base copies the
        ' geometry from the old pane.
        If oldPane Is Nothing Then
            LoadSmartTrackPosition(newPane)
        Else
            MyBase.TransferSizeAndPosition(oldPane, newPane)
        End If
    End Sub

    Protected Overrides Sub DocCloseHandler(doc As Object)
        ' Saved before the base handler runs.
        SaveSizeAndPosition(ActiveWindowPane)
        MyBase.DocCloseHandler(doc)
    End Sub

    Protected Overrides Sub SetSizeAndPosition(pane As CustomTaskPane, width As Integer, height As Integer, dockPosition As Microsoft.Office.Core.MsoCTPDockPosition)
        MyBase.SetSizeAndPosition(pane, width, height, dockPosition)
        ' Loading also goes through here and so saves again, but Save does nothing when the values
        ' are unchanged.
        SaveSizeAndPosition(pane)
    End Sub

    ''' <summary>
    ''' Only the active window's pane is saved; the workbook and window arguments are not read.
    ''' </summary>
    Private Sub SaveOnWindowDeactivate(ByVal workbook As Microsoft.Office.Interop.Excel.Workbook, ByVal window As Microsoft.Office.Interop.Excel.Window)
        SaveSizeAndPosition(ActiveWindowPane)
    End Sub
    Private Sub SaveOrLoadOnVisibilityChange(ByVal visibility As Boolean)
        If visibility Then
            Dim pane = ActiveWindowPane
            ' No pane exists for the active window yet: one is added for the application's active
            ' window and given the content, or nothing happens if there is no active window.
            If pane Is Nothing Then
                Dim vbaWindow = _application.GetActiveWindow
                If vbaWindow Is Nothing Then Exit Sub
                pane = AddPane(vbaWindow)
                TransferContent(Nothing, pane)
            End If
            LoadSmartTrackPosition(pane)
            If Not pane.Visible Then pane.Visible = True
        Else
            SaveSizeAndPosition(ActiveWindowPane)
        End If
    End Sub
#Region "Sizing and Positioning"
    Private Sub LoadSmartTrackPosition(pane As CustomTaskPane)
        SetSizeAndPosition(pane, PaneSizeAndPosition.Width, PaneSizeAndPosition.Height, PaneSizeAndPosition.DockingPosition)
    End Sub

    Private Sub SaveSizeAndPosition(pane As CustomTaskPane)
        ' Null guard, because ActiveWindowPane can be Nothing.
        If pane IsNot Nothing Then PaneSizeAndPosition.Save(pane)
    End Sub

#End Region
End Class

''' <summary>
''' Serialized as part of UserSettings, which is where Instance reads and writes it.
''' </summary>
<Serializable, SerializedIn("UserSettings")>
Public Class PaneSizeAndPosition
    ''' <summary>
    ''' Defaults for a first run are docked right, 300 wide and height 0.
    ''' </summary>
    Property DockingPosition As Microsoft.Office.Core.MsoCTPDockPosition = Microsoft.Office.Core.MsoCTPDockPosition.msoCTPDockPositionRight
    Property Width As Integer = 300
    Property Height As Integer = 0

    Public Shared Property Instance As PaneSizeAndPosition
        Get
            Return Config.LocalSettings.UserSettings.Instance.SmartTrackDockPosition
        End Get
        Set(ByVal Value As PaneSizeAndPosition)
            Config.LocalSettings.UserSettings.Instance.SmartTrackDockPosition = Value
        End Set
    End Property

    Public Sub Save(taskPane As CustomTaskPane)
        ' Example: saved 300 wide and docked right, and the user widens the pane to 350. The
        ' widths differ, so all three values are copied and reassigned to Instance. Had the pane
        ' ended at 300 wide and still docked right, nothing would be written.
        If (Me.Width <> taskPane.Width) OrElse (Me.Height <> taskPane.Height) OrElse (Me.DockingPosition <> taskPane.DockPosition) Then
            Me.DockingPosition = taskPane.DockPosition
            Me.Width = taskPane.Width
            Me.Height = taskPane.Height
            Instance = Me
        End If
    End Sub
End Class
End Namespace
