' Pairs an AI model value with the label text shown for it, both fixed at construction.
Imports LorviLin.Engine.PowerPoint.AzureOpenAI

Public Class AiModelViewModel
    Public ReadOnly Property Label As String
    Public ReadOnly Property Model As AiModels

    Public Sub New(value As AiModels, labelText As String)
        Label = labelText
        Model = value
    End Sub
End Class
