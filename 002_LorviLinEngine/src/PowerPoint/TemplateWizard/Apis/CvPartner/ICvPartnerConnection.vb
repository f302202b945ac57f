' Describes a connection that asynchronously fetches a response typed as T for a route, and raw
' bytes for a URL.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis


Namespace PowerPoint.TemplateWizard.Apis.CvPartner
Public Interface ICvPartnerConnection

    Function GetResponseAsync(Of T)(route As String) As Threading.Tasks.Task(Of T)

    Function GetByteArrayAsync(url As String) As Threading.Tasks.Task(Of Byte())

End Interface
End Namespace
