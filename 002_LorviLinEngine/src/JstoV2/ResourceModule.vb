' Ninject module for the WebView2 side. IResourceProvider resolves through a factory method that
' returns a new ProdResourceProvider. WebView2Settings binds to one shared instance whose Language
' is Nothing.
Imports Ninject.Modules
Imports LorviLin.Engine.JstoV2.Handlers
Imports LorviLin.Engine.JstoV2.Handlers.Interface
Imports LorviLin.Engine.JstoV2.Model

Namespace JstoV2
Public Class ResourceModule
  Inherits NinjectModule

  Public Overrides Sub Load()
    Bind(Of IResourceProvider)().ToMethod(AddressOf GetResourceProvider)
    Bind(Of WebView2Settings)().ToConstant(New WebView2Settings() With {.Language = Nothing})

  End Sub

  Private Shared Function GetResourceProvider() As IResourceProvider

    Return New ProdResourceProvider()
  End Function
End Class
End Namespace
