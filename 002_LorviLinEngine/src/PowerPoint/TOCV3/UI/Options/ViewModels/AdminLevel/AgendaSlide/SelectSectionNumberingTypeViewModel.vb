' Presents the section numbering type as a choice among the provider's INumberingType entries.
' TocOptions.NumberingOption stores only the numbering type enum, so the getter recovers the
' choice object by matching that enum against Provider.AllChoices. The tooltip comes from
' whichever choice matches.
Imports System.ComponentModel
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.Options.NumberingTypes
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.AgendaSlide
    Public Class SelectSectionNumberingTypeViewModel
        Inherits TocOptionMultipleChoiceViewModelBase(Of INumberingType)

        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.SectionNumbering

        ''' <summary>
        ''' This is computed on each read from the current choice, so it follows the stored
        ''' numbering type instead of being fixed at construction.
        ''' </summary>
        Public Overrides ReadOnly Property ToolTip As String
            Get
                Return InnerGetValue().Tooltip
            End Get
        End Property

        Public Sub New(updateValueCommand As IValueUpdateCommand(Of ITocOptionChoice(Of INumberingType)),
                       provider As ITocOptionChoiceProvider(Of INumberingType), tocOptions As TocContentOptions)
            MyBase.New(updateValueCommand, provider, tocOptions, New AllChoices(Of INumberingType))
        End Sub

        Protected Overrides Function InnerGetValue() As ITocOptionChoice(Of INumberingType)
            Dim currentSetting As NumberingOptions.NumberingTypes = TocOptions.NumberingOption.NumType
            ' FirstOrDefault returns the first choice whose Type equals the stored setting, or
            ' Nothing if no choice matches.
            Return Provider.AllChoices.FirstOrDefault(Function(c) c.Value.Type = currentSetting)
        End Function

        Protected Overrides Sub InnerSetValue(newValue As ITocOptionChoice(Of INumberingType))
            TocOptions.NumberingOption.NumType = newValue.Value.Type
        End Sub
    End Class
End Namespace
