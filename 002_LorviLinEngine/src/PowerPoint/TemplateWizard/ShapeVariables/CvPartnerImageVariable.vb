' Turns a configured user value into a local image file for a shape. It looks up the value stored
' under this variable's Id through the content provider, fetches that user's image bytes from the
' CV Partner service, and writes them to a temporary file whose path is returned.
Imports LorviLin.Common.Network
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs

Namespace PowerPoint.TemplateWizard.ShapeVariables
    Public Class CvPartnerImageVariable
        Inherits ShapeVariableBase

        Public Sub New(id As String, contentProvider As IContentProvider, cvPartnerService As ICvPartnerService, member As String)
            MyBase.New(id, contentProvider, member)
            Me.CvPartnerService = cvPartnerService
        End Sub

        Private ReadOnly Property CvPartnerService As ICvPartnerService

        ''' <summary>
        ''' Returns Nothing when no service was supplied. A failed fetch is only logged, not
        ''' rethrown, so the bytes still equal Nothing when they reach the temporary-file writer.
        ''' </summary>
        Public Overrides Async Function GetLocalImagePathAsync(wizardFieldValuesById As Dictionary(Of String, String)) As Task(Of String)
            If CvPartnerService Is Nothing Then
                Return Nothing
            End If

            Dim inputValues As InputValues = Await ContentProvider.GetInputValuesAsync(wizardFieldValuesById, Id, Nothing)
            Dim user As String = inputValues(Id)
            Dim bytes As Byte() = Nothing

            Try
                bytes = Await CvPartnerService.GetImageAsync(user, False)
            Catch e As Exception
                Log.[Error]($"Template Wizard: failed to retrieve image for user id {user}")
            End Try
            Return DownloadHelper.WriteBytesToLocalTemporaryFile(bytes)
        End Function
    End Class
End Namespace
