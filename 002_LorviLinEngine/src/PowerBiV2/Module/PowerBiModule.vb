' Builds the Ninject kernel for the current Office host by combining the JstoV2 resource and Jsto
' modules and the shared Power BI module with the host's own module.
Imports Ninject

Namespace PowerBiV2.Module
Public Class PowerBiModule

    Public Shared Function GetKernel() As IKernel
        If Engine.IsWord() Then
            Return New StandardKernel(
                New JstoV2.ResourceModule,
                New JstoV2.JstoModule,
                New CorePowerBiModule,
                New WordPbiModule()
            )
        ElseIf Engine.IsPowerPoint Then
            Return New StandardKernel(
                New JstoV2.ResourceModule,
                New JstoV2.JstoModule,
                New CorePowerBiModule,
                New PowerPointPbiModule()
            )
        Else
            ' Hosts other than Word and PowerPoint get no kernel; callers receive
            ' NotImplementedException.
            Throw New NotImplementedException()
        End If
    End Function
End Class
End Namespace
