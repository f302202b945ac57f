' Picks the Power BI ribbon singleton by browser runtime: the WebView2-based ribbon when the Edge
' WebView2 runtime is installed, otherwise the CEF-based ribbon, logging which one was chosen.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.JstoV2

Namespace PowerBiV2
Public Class PowerBiRibbonManager
    Public Shared Function GetInstance() As IPowerBiRibbon
        If EdgeRuntime.EdgeRuntimeIsInstalled Then
            Log.Info($"Edge WebView2 runtime is installed, version={EdgeRuntime.GetVersion()}")
            Return PowerBiV2Ribbon.Instance

        Else
            Log.Info($"Could not find Edge WebView2 runtime, using CEF instead")
            Return PowerBi.PowerBiRibbon.Instance
        End If
    End Function
End Class
End Namespace
