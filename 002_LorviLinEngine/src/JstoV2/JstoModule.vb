Imports Ninject.Modules
Imports LorviLin.Engine.JstoV2.Screenshot
Imports LorviLin.Engine.JstoV2.Screenshot.Interface

Namespace JstoV2
''' <summary>
''' The embedded browsers the Power BI services use beside their windows: the off-screen browser
''' that takes the captures.
''' </summary>
Public Class JstoModule
    Inherits NinjectModule

    Public Overrides Sub Load()
        Bind(Of IOffscreenBrowser)().To(Of OffscreenBrowser)()
    End Sub
End Class
End Namespace
