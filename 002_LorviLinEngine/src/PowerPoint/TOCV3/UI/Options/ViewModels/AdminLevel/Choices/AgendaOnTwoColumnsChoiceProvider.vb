' Supplies three fixed two-column agenda choices, each pairing a localized label with a flag pair.
' The inherited FromValue and GetFilteredValues search the list that this class builds.
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
    Public Class AgendaOnTwoColumnsChoiceProvider
        Inherits TocOptionChoiceProviderBase(Of AgendaOnTwoColumnsChoiceValue)

        ''' <summary>
        ''' Flag pairs are (DisplayOnTwoColumns, ForceDisplayOnTwoColumns): Always is (True, True),
        ''' OnlyIfNeeded is (True, False) and Never is (False, False). No choice holds (False,
        ''' True), so FromValue on that pair finds no match, and First throws
        ''' InvalidOperationException.
        ''' </summary>
        Private ReadOnly _alwaysTwoColumnsValue As AgendaOnTwoColumnsChoiceValue = New AgendaOnTwoColumnsChoiceValue(True, True)
        Private ReadOnly _twoColumnsIfNeededValue As AgendaOnTwoColumnsChoiceValue = New AgendaOnTwoColumnsChoiceValue(True, False)
        Private ReadOnly _neverTwoColumnsValue As AgendaOnTwoColumnsChoiceValue = New AgendaOnTwoColumnsChoiceValue(False, False)

        Private ReadOnly _alwaysTwoColumns As AgendaOnTwoColumnsChoice = New AgendaOnTwoColumnsChoice(LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.Always, _alwaysTwoColumnsValue)
        Private ReadOnly _twoColumnsIfNeeded As AgendaOnTwoColumnsChoice = New AgendaOnTwoColumnsChoice(LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.OnlyIfNeeded, _twoColumnsIfNeededValue)
        Private ReadOnly _neverTwoColumns As AgendaOnTwoColumnsChoice = New AgendaOnTwoColumnsChoice(LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.Never, _neverTwoColumnsValue)

        Public Overrides ReadOnly Property AllChoices As List(Of ITocOptionChoice(Of AgendaOnTwoColumnsChoiceValue))
            Get
                ' A new list is built on each read, but the same three choice instances go into it
                ' in this fixed order every time.
                Dim list = New List(Of ITocOptionChoice(Of AgendaOnTwoColumnsChoiceValue))()
                list.Add(_alwaysTwoColumns)
                list.Add(_twoColumnsIfNeeded)
                list.Add(_neverTwoColumns)

                Return list
            End Get
        End Property
    End Class
End Namespace
