Imports Microsoft.Office.Core

Namespace PowerpointToolbox.Templates
    ''' <summary>
    ''' A template known by its file alone (such as a dynamic template chosen by file name).
    ''' </summary>
    Public MustInherit Class TemplateBase
        Friend MustOverride ReadOnly Property TemplatePath As String

        ''' <summary>
        ''' A new untitled presentation from the template file, in a window.
        ''' </summary>
        Public Function CreateNewPresentation() As MsPowerPoint.Presentation
            Return Engine.PowerPoint.Application.Presentations.Open(TemplatePath, MsoTriState.msoFalse, MsoTriState.msoTrue, MsoTriState.msoTrue)
        End Function
    End Class
End Namespace
