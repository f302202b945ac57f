' Exposes the "zero before section number" agenda option as a Boolean setting in the admin editor.
' It reads and writes TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.ZeroBeforeSecNum,
' which RefreshBreadcrumb later uses to build its ScriptingTool.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels
Public Class SetZeroBeforeSectionNumberViewModel
    Inherits TocOptionViewModelBase(Of Boolean)

    Public Sub New(valueUpdateCommand As IValueUpdateCommand(Of Boolean),
                   tocOptions As TocContentOptions)
        MyBase.New(valueUpdateCommand, tocOptions)
    End Sub

    ''' <summary>
    ''' Set from the localized message once, when the instance is created.
    ''' </summary>
    Private _Description As String = Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.AddZeroBeforeSecNum
    Public Overrides ReadOnly Property Description As String
        Get
            Return _Description
        End Get
    End Property

    ''' <summary>
    ''' Writes directly into the shared options object, so later refreshes that read these options
    ''' see the new value.
    ''' </summary>
    Protected Overrides Sub InnerSetValue(newValue As Boolean)
        TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.ZeroBeforeSecNum = newValue
    End Sub

    Protected Overrides Function InnerGetValue() As Boolean
        Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.ZeroBeforeSecNum
    End Function

End Class
End Namespace
