Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Templates.DynamicTemplates.TemplateList
    ''' <summary>
    ''' A template file from which new presentations are made; each kind of template says where its
    ''' file lies.
    ''' </summary>
    Public MustInherit Class TemplateBase
        Friend MustOverride ReadOnly Property TemplatePath As String

        ''' <summary>
        ''' A new untitled presentation from the template file, in its own window.
        ''' </summary>
        Public Function CreateNewPresentation() As Presentation
            Return Engine.PowerPoint.Application.Presentations.Open(TemplatePath, MsoTriState.msoFalse, MsoTriState.msoTrue, MsoTriState.msoTrue)
        End Function
    End Class
End Namespace
