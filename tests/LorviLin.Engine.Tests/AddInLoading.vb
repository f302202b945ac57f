Imports System.Xml.Linq
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools

''' <summary>
''' Loads an add-in in a stand-in host as VSTO loads it: its ribbon object, the ribbon XML, startup
''' and the ribbon's onLoad, with the add-in's servers those of this machine. The stand-in licence
''' library refuses every licence, so the ribbon stays deactivated; a job's test calls the engine
''' member its control calls, behind that check, as a try of the job does.
''' </summary>
Friend Module AddInLoading
    Friend Function Load(addIn As AddInBase, ribbonId As String) As (Ribbon As IRibbonExtensibility, Xml As XDocument)
        Config.LocalSettings.UserSettings.Instance.TargetEnvironment = LorviLin.Common.Config.TargetEnvironment.Local
        Dim ribbon = addIn.GetRibbonExtensibility()
        Dim xml = XDocument.Parse(ribbon.GetCustomUI(ribbonId))
        addIn.OnStartup()
        ribbon.GetType().GetMethod(xml.Root.Attribute("onLoad").Value).Invoke(ribbon, {New LoadedRibbonUI()})
        Return (ribbon, xml)
    End Function
End Module
