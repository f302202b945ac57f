Imports LorviLin.Engine.Tools.Scripting
Imports Xunit

Namespace PowerpointToolbox
    ''' <summary>
    ''' The scripting tool that writes the agenda's scripted shapes and reminders: the text variables
    ''' of a script become its rules, and their values replace them.
    ''' </summary>
    Public Class ScriptedTextTests
        <Fact>
        Public Sub TheScriptsVariablesAreReplacedByTheirValuesIgnoringCaseAndUnknownOnesStay()
            Dim tool As New ScriptingTool(True)
            tool.InitializeScriptKeysFromText("<%SectionNum%>. <%SectionName%> <%Other%>")
            tool.Rules("<%SectionNum%>") = "02"
            tool.Rules("<%SectionName%>") = "Costs"
            tool.Rules.Remove("<%Other%>")

            Assert.Equal("02. Costs <%Other%>", tool.Replace("<%SectionNum%>. <%SECTIONNAME%> <%Other%>"))
            Assert.Equal(2, tool.Rules.Count)
            Assert.True(tool.ZeroBeforeSecNum)
        End Sub

        <Fact>
        Public Sub ItemNamesAndKeysConvertBothWays()
            Assert.Equal("<%Footer1%>", ScriptingTool.ItemNameToKey("Footer1"))
            Assert.Equal("Footer1", ScriptingTool.KeyToItemName("<%Footer1%>"))
            Assert.Equal("plain", ScriptingTool.KeyToItemName("plain"))
        End Sub
    End Class
End Namespace
