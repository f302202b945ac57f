' Creates a Word custom task pane that hosts the WPF IntegratorPanel for one document.
' CreateTaskPane expects the additional parameter to be a Word Document. It reuses the option set
' already stored for that document, or builds a new one from the document's content. It then
' activates the document, adds the pane to the given window, and docks it.
Imports System.Reflection
Imports LorviLin.Engine.Tools.UI
Imports Office = Microsoft.Office.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace WordToolbox.Template
    <Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
    Public Class AutoFillIntegratorForm
        Inherits WPFHostForm
        Implements ILorviLinWPFHostForm

        Public Property CustomTaskPane As Office.CustomTaskPane Implements ILorviLinWPFHostForm.CustomTaskPane

        Public Sub CreateTaskPane(collection As Office.CustomTaskPaneCollection,
                                  wn As Microsoft.Office.Interop.Word.Window, additionalParameter As Object) _
        Implements ILorviLinWPFHostForm.CreateTaskPane
            Dim tmp As Microsoft.Office.Interop.Word.Document = DirectCast(additionalParameter, Microsoft.Office.Interop.Word.Document)
            Dim optionSet As AutoFillOptionSet = Nothing
            ' When no stored option set can be loaded, a fresh one is filled from the document and
            ' given the document's full path as its template path.
            If Not AutoFillOptionSet.TryLoad(tmp, optionSet) Then
                optionSet = New AutoFillOptionSet()
                optionSet.LoadDocument(tmp)
                optionSet.TemplatePath = tmp.FullName
            End If

            ' Activate window
            tmp.Activate()
            CustomTaskPane = collection.Add(Me, "AutoDoc Integrator", wn)
            Dim integratorPanel = New IntegratorPanel(optionSet, CustomTaskPane) With {.VerticalAlignment = System.Windows.VerticalAlignment.Stretch}
            WPFHost.Child = integratorPanel

            ' The pane is docked on the right at 300 DPI-independent units, and
            ' DockPositionRestrict stops the user from moving it elsewhere.
            CustomTaskPane.SetDpiIndependentWidth(300)
            CustomTaskPane.DockPosition = Microsoft.Office.Core.MsoCTPDockPosition.msoCTPDockPositionRight
            CustomTaskPane.DockPositionRestrict = Microsoft.Office.Core.MsoCTPDockPositionRestrict.msoCTPDockPositionRestrictNoChange

        End Sub

    End Class

End Namespace
