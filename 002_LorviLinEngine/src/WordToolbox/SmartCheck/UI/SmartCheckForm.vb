Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI
Imports Office = Microsoft.Office.Tools

Namespace WordToolbox.SmartCheck.UI
    ''' <summary>
    ''' The SmartCheck task pane of a Word window (see WordPanePerWindowWrapper): SmartCheckControl
    ''' on the window's document, under an Analyse and a Fix all button that start the Word engine's
    ''' jobs on the control's SmartCheckController.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
    Public Class SmartCheckForm
        Inherits WPFHostForm
        Implements ILorviLinWPFHostForm

        Public Property CustomTaskPane As Office.CustomTaskPane Implements ILorviLinWPFHostForm.CustomTaskPane

        Public ReadOnly Property Controller As SmartCheckController

        ''' <summary>
        ''' additionalParameter is not used: the pane checks the window's document.
        ''' </summary>
        Public Sub CreateTaskPane(collection As Office.CustomTaskPaneCollection, wn As MsWord.Window, additionalParameter As Object) Implements ILorviLinWPFHostForm.CreateTaskPane
            _Controller = New SmartCheckController(New WordContentProvider(wn.Document))
            WPFHost.Child = New SmartCheckControl(Controller)

            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
            Dim analyse As New Button With {.Text = Controller.SettingsViewModel.Refresh, .AutoSize = True}
            Dim fixAll As New Button With {.Text = Controller.SettingsViewModel.FixAll, .AutoSize = True}
            AddHandler analyse.Click, Sub() Engine.Word.TryToComputeWarningsStart(Controller)
            AddHandler fixAll.Click, Sub() Engine.Word.TryToFixAll(Controller)
            buttons.Controls.AddRange({analyse, fixAll})
            Controls.Add(buttons)

            CustomTaskPane = collection.Add(Me, Messages.Instance.Onboarding.SmartCheckTitle, wn)
            CustomTaskPane.SetDpiIndependentWidth(420)
        End Sub
    End Class
End Namespace
