' Chooses between letting appendices follow the section layout and giving them a specific layout,
' stored as the design and layout names of UsedSlideLayouts.AppendixLayout. An empty name marks
' the first case. Picking the second copies the section layout's names into the appendix layout
' and raises LayoutChanged.
Imports System.ComponentModel
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.Options.UsedLayouts

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Appendix
    Public Class SectionOrSpecificLayoutForAppendixViewModel
        Inherits TocOptionMultipleChoiceViewModelBase(Of Boolean)

        ''' <summary>
        ''' Only InnerSetValue raises this, when the False choice is stored, after the section names
        ''' have been copied.
        ''' </summary>
        Public Event LayoutChanged()

        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AppendixOptions.ChooseAppendixLayout

        Public Sub New(updateValueCommand As IValueUpdateCommand(Of ITocOptionChoice(Of Boolean)), provider As ITocOptionChoiceProvider(Of Boolean), tocOptions As TocContentOptions)
            MyBase.New(updateValueCommand, provider, tocOptions, New AllChoices(Of Boolean))
        End Sub

        Protected Overrides Function InnerGetValue() As ITocOptionChoice(Of Boolean)
            Dim appendixLayout As TocLayout = TocOptions.UsedSlideLayouts.AppendixLayout
            ' The value is True when either name is empty. For example, DesignName "Corporate"
            ' with an empty LayoutName reads as True.
            Dim newValue As Boolean = appendixLayout.DesignName = String.Empty OrElse
                                      appendixLayout.LayoutName = String.Empty
            Return GetChoiceFromValue(newValue)
        End Function

        Protected Overrides Sub InnerSetValue(newValue As ITocOptionChoice(Of Boolean))
            If newValue.Value Then
                With TocOptions.UsedSlideLayouts.AppendixLayout
                    .DesignName = String.Empty
                    .LayoutName = String.Empty
                End With
            Else
                With TocOptions.UsedSlideLayouts
                    .AppendixLayout.DesignName = .SectionLayout.DesignName
                    .AppendixLayout.LayoutName = .SectionLayout.LayoutName
                End With
                ' If the section layout's own names are empty, the copy leaves AppendixLayout
                ' empty too, so the next read returns True.
                RaiseEvent LayoutChanged()
            End If
        End Sub
    End Class
End Namespace
