' Lets the appendix numbering type be picked from choices and keeps that pick in step with another
' numbering-type view model passed in as a constraint. When that view model raises ValueChanged,
' PossibleValues is re-announced and the current pick is kept if still offered, otherwise replaced
' by another offered value. Reads go through NumberingOptionForAppendix.NumType and may write a
' replacement back.
Imports System.ComponentModel
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.Options.NumberingTypes
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.NumberingOptions

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.AgendaSlide
    Public Class SelectAppendixSubsectionNumberingTypeViewModel
        Inherits TocOptionMultipleChoiceViewModelBase(Of INumberingType)

        Private WithEvents _constrainingNumberingTypeViewModel As ITocOptionViewModel(Of ITocOptionChoice(Of INumberingType))

        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.AppendixSubsectionNumbering

        Public Overrides ReadOnly Property ToolTip As String
            Get
                ' Calls InnerGetValue on every read, so reading ToolTip can also write NumType.
                Return InnerGetValue().Tooltip
            End Get
        End Property

        Public Sub New(updateValueCommand As IValueUpdateCommand(Of ITocOptionChoice(Of INumberingType)),
                       provider As ITocOptionChoiceProvider(Of INumberingType),
                       tocOptions As TocContentOptions,
                       constrainingNumberingTypeViewModel As ITocOptionViewModel(Of ITocOptionChoice(Of INumberingType)))
            MyBase.New(updateValueCommand, provider, tocOptions, New DistinctNumberingTypes())
            _constrainingNumberingTypeViewModel = constrainingNumberingTypeViewModel
        End Sub

        Public Sub OnConstraintChangedRefreshPossibleValues() Handles _constrainingNumberingTypeViewModel.ValueChanged
            Dim currentValue = Value
            NotifyPropertyChanged(NameOf(PossibleValues))
            ' Moves Value to the first possible value other than the saved one, compared by
            ' reference; with possible values {A, C} and saved B, this picks A.
            Me.Value = Me.PossibleValues.FirstOrDefault(Function(v) v IsNot currentValue)
            ' Restores the saved value if still offered: with {A, C} and saved A, Value goes to C
            ' and back to A. If only the saved value is offered, the line above yields Nothing and
            ' this restores it.
            If Me.PossibleValues.Contains(currentValue) Then
                Me.Value = currentValue
            End If
            NotifyPropertyChanged(NameOf(Value))
        End Sub

        Protected Overrides Function InnerGetValue() As ITocOptionChoice(Of INumberingType)
            Dim currentValue As NumberingTypes = TocOptions.NumberingOptionForAppendix.NumType
            Dim currentChoice = Provider.AllChoices.FirstOrDefault(Function(c) c.Value.Type = currentValue)
            ' currentChoice is the choice whose Value.Type equals the stored NumType, and it is
            ' returned untouched when allowed.
            If Me.PossibleValues.Contains(currentChoice) Then
                Return currentChoice
            End If
            ' Otherwise the first choice in AllChoices with the same DisplayName is written back
            ' through InnerSetValue, so a read can change the options.
            Dim firstAvailableChoice = Provider.AllChoices.FirstOrDefault(Function(c) c.DisplayName = currentChoice.DisplayName)
            InnerSetValue(firstAvailableChoice)
            Return firstAvailableChoice
        End Function

        Protected Overrides Sub InnerSetValue(newValue As ITocOptionChoice(Of INumberingType))
            ' Nothing is ignored, and the stored NumType stays as it was.
            If newValue Is Nothing Then
                Return
            End If
            With newValue
                TocOptions.NumberingOptionForAppendix.NumType = .Value.Type
            End With
        End Sub
    End Class
End Namespace
