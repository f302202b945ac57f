' Fills a breadcrumb shape by running its own text through a scripting tool. The tool first learns
' the script keys found in the shape's text. It is then filled from a placeholder slide that the
' context provider builds for the section. Last, each text run is rewritten in place with the
' replaced text.
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.TOCV3.Breadcrumb.Context.BreadcrumbTextReplacers
    Friend Class ScriptedBreadcrumbTextReplacer
        Implements IBreadcrumbTextReplacer
        Private ReadOnly _scriptingTool As Tools.Scripting.ScriptingTool
        Private ReadOnly _scriptingToolContextProvider As IScriptingToolContextProvider

        Public Sub New(scriptingTool As Tools.Scripting.ScriptingTool, scriptingToolContextProvider As IScriptingToolContextProvider)
            _scriptingTool = scriptingTool
            _scriptingToolContextProvider = scriptingToolContextProvider
        End Sub

        Public Sub ReplaceBreadcrumbText(breadcrumbShape As Microsoft.Office.Interop.PowerPoint.Shape, section As PowerpointToolbox.TOCV3.Section) Implements IBreadcrumbTextReplacer.ReplaceBreadcrumbText
            Dim breadcrumbTextRange As Microsoft.Office.Interop.PowerPoint.TextRange = breadcrumbShape.GetTextRangeOrNothing
            ' The keys must be initialized from the full shape text before FillScriptingTool and
            ' Replace are called.
            _scriptingTool.InitializeScriptKeysFromText(breadcrumbShape.Text)

            Dim slide As PowerpointToolbox.TOCV3.SlideAsTocItem = _scriptingToolContextProvider.GetScriptingToolContext(section)
            ScriptingToolFillingService.FillScriptingTool(_scriptingTool, slide)

            ' Replace runs on each run separately, so a key is only matched inside a single run.
            For Each run In breadcrumbTextRange.RunList
                Dim newText As String = _scriptingTool.Replace(run.Text)
                run.SetRunText(newText)
            Next
        End Sub
    End Class
End Namespace
