' Builds the admin-level option view models for three scripted subsection shapes, following the
' section-level class but with the subsection view model types. For each shape number, the
' constructor makes a Boolean-command view model and a String-command view model and wraps them in
' a SetShapeScriptingParametersViewModel property. The same options object and command instances
' are handed to all six inner view models.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Subsection.ScriptedShapes
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels.AlgoSpecificOptions

    Public Class ScriptedShapesSpecificSubsectionOptions

#Region "Properties and constructor"

        Public Property SetShape1ScriptingParametersViewModel As SetShapeScriptingParametersViewModel

        Public Property SetShape2ScriptingParametersViewModel As SetShapeScriptingParametersViewModel

        Public Property SetShape3ScriptingParametersViewModel As SetShapeScriptingParametersViewModel

        ''' <summary>
        ''' Arguments are not checked here; each is forwarded as is to the inner view model
        ''' constructors that need it.
        ''' </summary>
        Public Sub New(tocOptions As PowerpointToolbox.TOCV3.TOCContentOptions,
                       booleanUpdateCommand As IValueUpdateCommand(Of Boolean),
                       stringUpdateCommand As IValueUpdateCommand(Of String))
            Dim displaySubSectionShape1ToBeSetViewModel = New DisplaySubSectionShape1ViewModel(booleanUpdateCommand, tocOptions)
            Dim setSubSectionShape1ValueScriptViewModel = New SetSubSectionShape1ScriptViewModel(stringUpdateCommand, tocOptions)
            ' The subsection display view model is the wrapper's first argument and the script
            ' view model its second.
            SetShape1ScriptingParametersViewModel = New SetShapeScriptingParametersViewModel(displaySubSectionShape1ToBeSetViewModel, setSubSectionShape1ValueScriptViewModel)

            Dim displaySubSectionShape2ToBeSetViewModel = New DisplaySubSectionShape2ViewModel(booleanUpdateCommand, tocOptions)
            Dim setSubSectionShape2ValueScriptViewModel = New SetSubSectionShape2ScriptViewModel(stringUpdateCommand, tocOptions)
            SetShape2ScriptingParametersViewModel = New SetShapeScriptingParametersViewModel(displaySubSectionShape2ToBeSetViewModel, setSubSectionShape2ValueScriptViewModel)

            ' Shape 3 repeats the pattern with its own numbered subsection types; a further shape
            ' would need a new property and a matching block.
            Dim displaySubSectionShape3ToBeSetViewModel = New DisplaySubSectionShape3ViewModel(booleanUpdateCommand, tocOptions)
            Dim setSubSectionShape3ValueScriptViewModel = New SetSubSectionShape3ScriptViewModel(stringUpdateCommand, tocOptions)
            SetShape3ScriptingParametersViewModel = New SetShapeScriptingParametersViewModel(displaySubSectionShape3ToBeSetViewModel, setSubSectionShape3ValueScriptViewModel)
        End Sub

#End Region

    End Class

End Namespace
