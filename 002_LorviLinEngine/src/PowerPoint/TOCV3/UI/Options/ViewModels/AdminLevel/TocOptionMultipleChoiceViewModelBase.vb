' Base for options whose value is one choice among several. The choices come from a provider and
' are narrowed by the filter given at construction. The option's Value is the chosen
' ITocOptionChoice itself, and it is updated through the same command chain as any other option.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel
Public MustInherit Class TocOptionMultipleChoiceViewModelBase(Of TValue)
    Inherits TocOptionViewModelBase(Of ITocOptionChoice(Of TValue))
    Private ReadOnly _choiceFilter As IChoiceFilter(Of TValue)

    Protected ReadOnly Property Provider As ITocOptionChoiceProvider(Of TValue)

    Public ReadOnly Property PossibleValues As List(Of ITocOptionChoice(Of TValue))
        Get
            ' Queries the provider on every read, so the list reflects whatever the provider and
            ' filter return at that moment.
            Return Provider.GetFilteredValues(_choiceFilter)
        End Get
    End Property

    Protected Sub New(updateValueCommand As IValueUpdateCommand(Of ITocOptionChoice(Of TValue)),
                      provider As ITocOptionChoiceProvider(Of TValue),
                      tocOptions As PowerpointToolbox.TOCV3.TocContentOptions, choiceFilter As IChoiceFilter(Of TValue))
        MyBase.New(updateValueCommand, tocOptions)
        _Provider = provider
        _choiceFilter = choiceFilter
    End Sub

    Protected Function GetChoiceFromValue(choiceValue As TValue) As ITocOptionChoice(Of TValue)
        ' Maps a raw value to its choice object through the provider, for subclasses whose options
        ' store raw values.
        Return Provider.FromValue(choiceValue)
    End Function
End Class
End Namespace
