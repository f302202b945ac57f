' Builds the admin-level option view models for three scripted section shapes. For each shape
' number, the constructor creates one view model fed by the Boolean update command and one fed by
' the String update command. It then wraps the pair in a SetShapeScriptingParametersViewModel that
' is exposed as a property. All six inner view models receive the same options object and the same
' two command instances.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Section.ScriptedShapes
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels.AlgoSpecificOptions

    Public Class ScriptedShapesSpecificSectionOptions

#Region "Properties and constructor"

        ''' <summary>
        ''' Holds the shape 1 pair; shapes 2 and 3 repeat the same construction with their own
        ''' numbered view model types.
        ''' </summary>
        Public Property SetShape1ScriptingParametersViewModel As SetShapeScriptingParametersViewModel

        Public Property SetShape2ScriptingParametersViewModel As SetShapeScriptingParametersViewModel

        Public Property SetShape3ScriptingParametersViewModel As SetShapeScriptingParametersViewModel

        ''' <summary>
        ''' No argument is checked here; each one is passed unchanged into the inner view model
        ''' constructors that take it.
        ''' </summary>
        Public Sub New(tocOptions As PowerpointToolbox.TOCV3.TOCContentOptions,
                       booleanUpdateCommand As IValueUpdateCommand(Of Boolean),
                       stringUpdateCommand As IValueUpdateCommand(Of String))
            Dim displaySubSectionShape1ToBeSetViewModel = New DisplaySectionShape1ViewModel(booleanUpdateCommand, tocOptions)
            Dim setSubSectionShape1ValueScriptViewModel = New SetSectionShape1ScriptViewModel(stringUpdateCommand, tocOptions)
            ' The display view model goes first and the script view model second in the wrapper's
            ' constructor.
            SetShape1ScriptingParametersViewModel = New SetShapeScriptingParametersViewModel(displaySubSectionShape1ToBeSetViewModel, setSubSectionShape1ValueScriptViewModel)

            Dim displaySubSectionShape2ToBeSetViewModel = New DisplaySectionShape2ViewModel(booleanUpdateCommand, tocOptions)
            Dim setSubSectionShape2ValueScriptViewModel = New SetSectionShape2ScriptViewModel(stringUpdateCommand, tocOptions)
            SetShape2ScriptingParametersViewModel = New SetShapeScriptingParametersViewModel(displaySubSectionShape2ToBeSetViewModel, setSubSectionShape2ValueScriptViewModel)

            Dim displaySubSectionShape3ToBeSetViewModel = New DisplaySectionShape3ViewModel(booleanUpdateCommand, tocOptions)
            Dim setSubSectionShape3ValueScriptViewModel = New SetSectionShape3ScriptViewModel(stringUpdateCommand, tocOptions)
            SetShape3ScriptingParametersViewModel = New SetShapeScriptingParametersViewModel(displaySubSectionShape3ToBeSetViewModel, setSubSectionShape3ValueScriptViewModel)
        End Sub

#End Region

    End Class

End Namespace
