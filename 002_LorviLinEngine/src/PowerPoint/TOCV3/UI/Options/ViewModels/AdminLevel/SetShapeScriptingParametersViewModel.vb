' Pairs two option view models, a Boolean one for displaying a shape and a string one for its
' script, so they can be handled as one object.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel
    Public Class SetShapeScriptingParametersViewModel

        Public ReadOnly Property SetShapeScriptViewModel As ITocOptionViewModel(Of String)
        Public ReadOnly Property DisplayShapeViewModel As ITocOptionViewModel(Of Boolean)

        Public Sub New(displayShapeViewModel As ITocOptionViewModel(Of Boolean), setShapeScriptViewModel As ITocOptionViewModel(Of String))
            Me.DisplayShapeViewModel = displayShapeViewModel
            Me.SetShapeScriptViewModel = setShapeScriptViewModel
        End Sub

    End Class
End Namespace
