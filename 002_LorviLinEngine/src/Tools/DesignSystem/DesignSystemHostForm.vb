' Creates a Design System WPF view inside a task pane, at most once per process, and shows it only
' to integrator users. Later calls reuse the pane kept in the shared field and reapply its width
' and visibility.
Imports System.Reflection
Imports Microsoft.Office.Tools
Imports LorviLin.Configuration
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.UI

Namespace Tools.DesignSystem
<Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
Class DesignSystemHostForm
    Inherits WPFHostForm

    Private Shared _customTaskPane As CustomTaskPane

    Public Shared Function ShowPane(customPanes As CustomTaskPaneCollection) As CustomTaskPane
        ' Non-integrators get Nothing, and no pane is created.
        If Not OptionSystem.IsIntegrator Then Return Nothing

        If _customTaskPane Is Nothing Then
            ' Prepare WPF host
            Dim paneForm As New DesignSystemHostForm()
            Dim ds As New DesignSystem()

            paneForm.WPFHost.Child = ds

            ' Prepare form
            _customTaskPane = customPanes.Add(paneForm, "Design System")
        End If

        ' Runs on every call, so a resized pane returns to 500 when shown again.
        _customTaskPane.SetDpiIndependentWidth(500)

        ' Display the Design System task pane
        _customTaskPane.Visible = True

        Return _customTaskPane
    End Function

End Class
End Namespace
