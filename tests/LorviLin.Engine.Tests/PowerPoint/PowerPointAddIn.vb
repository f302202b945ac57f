Imports System.Xml.Linq
Imports LorviLin.Engine.OfficeAddin
Imports Microsoft.Office.Tools
Imports MsPowerPoint = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint
    ''' <summary>
    ''' The add-in loaded in the PowerPoint stand-in as VSTO loads it (ribbon object, ribbon XML,
    ''' startup, the ribbon's onLoad), so that a job's test calls the engine member its ribbon
    ''' control calls, behind the licence check as a try of the job does.
    ''' </summary>
    Friend Module PowerPointAddIn
        Friend Sub LoadAddIn(application As MsPowerPoint.Application)
            Config.LocalSettings.UserSettings.Instance.TargetEnvironment = LorviLin.Common.Config.TargetEnvironment.Local
            Dim addIn As New OfficeAddin.PowerPointAddIn.ThisAddIn(application)
            Dim ribbon = addIn.GetRibbonExtensibility()
            Dim xml = XDocument.Parse(ribbon.GetCustomUI("Microsoft.PowerPoint.Presentation"))
            addIn.OnStartup()
            ribbon.GetType().GetMethod(xml.Root.Attribute("onLoad").Value).Invoke(ribbon, {New LoadedRibbonUI()})
        End Sub
    End Module
End Namespace
