Imports System.Net.Http
Imports LorviLin.Common.Network.WebRequest

Namespace PowerPoint.TemplateWizard.Apis
    ''' <summary>
    ''' Changes every request of a web service before it is sent (for example its headers).
    ''' </summary>
    Public Class RequestInterceptor
        Inherits HttpInterceptor

        Private ReadOnly _onBeforeRequestSent As Action(Of HttpRequestMessage)

        Public Sub New(onBeforeRequestSent As Action(Of HttpRequestMessage))
            _onBeforeRequestSent = onBeforeRequestSent
        End Sub

        Public Overrides Function OnBeforeRequestSentAsync(message As HttpRequestMessage) As Task
            _onBeforeRequestSent(message)
            Return Task.CompletedTask
        End Function
    End Class
End Namespace
