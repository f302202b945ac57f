' View model for one AI content generator, holding its name, type and input and a stop command.
Imports System.Windows.Input

Namespace PowerPoint.AzureOpenAI.UI
    Public Interface IAiContentGeneratorViewModel
        Property Name As String
        Property Type As ContentGeneratorTypes
        Property Input As String
        ReadOnly Property StopCommand As ICommand
    End Interface
End Namespace
