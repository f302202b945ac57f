' Shows the user fill-in panel for a bound document template in a Word custom task pane. Launch
' stores the pane manager in a shared field, picks a window, and asks the manager to toggle the
' pane, passing the option set and document as AutoFillUserFormParameters. CreateTaskPane expects
' that structure as its additional parameter and reads the manager from the shared field, so
' Launch must have set it first. CreateTaskPane loads the option set from the document, activates
' the document and hosts a UserPanel.
Imports System.Reflection
Imports LorviLin.Engine.Tools.UI
Imports Office = Microsoft.Office.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace WordToolbox.Template
    <Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
    Public Class AutoFillUserForm
        Inherits WPFHostForm
        Implements ILorviLinWPFHostForm

        Public Sub CreateTaskPane(collection As Office.CustomTaskPaneCollection, _
                                  wn As Microsoft.Office.Interop.Word.Window, additionalParameter As Object) _
        Implements ILorviLinWPFHostForm.CreateTaskPane
            Dim autoFillUserFormParams As AutoFillUserFormParameters = DirectCast(additionalParameter, AutoFillUserFormParameters)

            ' Reading Caption checks whether the given window is still usable. If that access
            ' throws, a new Word window is used instead.
            Try
                Dim unused = wn.Caption
            Catch
                wn = Engine.Word.Application.NewWindow
            End Try

            ' Load everything at creation of the pane
            autoFillUserFormParams.AutoFillOptionSet.LoadDocument(autoFillUserFormParams.BindedDocTemplate)

            ' Activate window
            autoFillUserFormParams.BindedDocTemplate.Activate()

            ' The pane header text comes from the UserPanel resources in the current UI culture.
            CustomTaskPane = collection.Add(Me, UserPanelResourceHelper.GetResource("PanelHeader"), wn)
            WPFHost.Child = New UserPanel(autoFillUserFormParams.AutoFillOptionSet, _
                        autoFillUserFormParams.BindedDocTemplate, _autoDocPaneManager)
            ' The pane is docked on the right at 420 DPI-independent units and locked in place.
            CustomTaskPane.SetDpiIndependentWidth(420)
            CustomTaskPane.DockPosition = Microsoft.Office.Core.MsoCTPDockPosition.msoCTPDockPositionRight
            CustomTaskPane.DockPositionRestrict = Microsoft.Office.Core.MsoCTPDockPositionRestrict.msoCTPDockPositionRestrictNoChange

        End Sub

        Public Property CustomTaskPane As Office.CustomTaskPane Implements ILorviLinWPFHostForm.CustomTaskPane

        ''' <summary>
        ''' Shared by all instances, so every pane created later receives the manager from the most
        ''' recent Launch.
        ''' </summary>
        Private Shared _autoDocPaneManager As WordPanePerWindowWrapper(Of AutoFillUserForm)

        Public Shared Sub Launch(autoDocPaneManager As WordPanePerWindowWrapper(Of AutoFillUserForm),
                                 autopaneAutoFillOptionSet As AutoFillOptionSet,
                                 bindedDocTemplate As Microsoft.Office.Interop.Word.Document)
            _autoDocPaneManager = autoDocPaneManager
            Dim wn As Microsoft.Office.Interop.Word.Window
            ' If reading ActiveWindow fails, a new window is opened so the pane always has a
            ' window to attach to.
            Try
                wn = Engine.Word.Application.ActiveWindow
            Catch
                wn = Engine.Word.Application.NewWindow
            End Try
            autoDocPaneManager.TogglePane(wn, New AutoFillUserFormParameters(autopaneAutoFillOptionSet, bindedDocTemplate))
        End Sub

    End Class

    ''' <summary>
    ''' Read-only pair carried as the untyped parameter through the pane manager to CreateTaskPane.
    ''' </summary>
    Public Structure AutoFillUserFormParameters
        Public ReadOnly AutoFillOptionSet As AutoFillOptionSet
        Public ReadOnly BindedDocTemplate As Microsoft.Office.Interop.Word.Document

        Public Sub New(autoFillOptionSet As AutoFillOptionSet, bindedDocTemplate As Microsoft.Office.Interop.Word.Document)
            Me.New()
            Me.AutoFillOptionSet = autoFillOptionSet
            Me.BindedDocTemplate = bindedDocTemplate
        End Sub
    End Structure

End Namespace
