' Handler that switches off browser-style features on a CoreWebView2 when attached, so the view
' behaves like an application surface. Detach is empty, so the settings stay as they were set.
Imports Microsoft.Web.WebView2.Core
Imports LorviLin.Engine.JstoV2.Handlers.Interface

Namespace JstoV2.Handlers
Public Class EdgeUIControlsHandler
            Implements IEdgeHandler
      Public Sub Attach(coreWebView2 As CoreWebView2) Implements IEdgeHandler.Attach
        ' Disable various UI features to avoid browser-like behavior in edge webview

        ' Settings
        coreWebView2.Settings.IsStatusBarEnabled = False
        ' With default dialogs off, JavaScript alert, confirm and prompt show no built-in UI;
        ' WebView2 raises ScriptDialogOpening for the host instead.
        coreWebView2.Settings.AreDefaultScriptDialogsEnabled = False
        coreWebView2.Settings.IsGeneralAutofillEnabled = False
        coreWebView2.Settings.IsPasswordAutosaveEnabled = False
        coreWebView2.Settings.IsPinchZoomEnabled = False
        coreWebView2.Settings.IsZoomControlEnabled = False
        coreWebView2.Settings.IsSwipeNavigationEnabled = False
        coreWebView2.Settings.AreDefaultContextMenusEnabled = False
        coreWebView2.Settings.AreBrowserAcceleratorKeysEnabled = False
        coreWebView2.Settings.IsBuiltInErrorPageEnabled = False
             End Sub

      Public Sub Detach() Implements IEdgeHandler.Detach

      End Sub
    End Class
End Namespace
