Imports LorviLin.Engine.Tools.ShortCuts
Imports Xunit

Namespace Tools
    ''' <summary>
    ''' The shortcut settings job rests on these rules: a list of shortcuts is refused when two of
    ''' its items share an ID or a key combination, and an item's text names Ctrl, its modifier and
    ''' its key.
    ''' </summary>
    Public Class ShortCutsTests
        Private Shared Function Item(id As Integer, key As String, modifier As Modifier?) As ShortCutItem
            Return New ShortCutItem With {.ID = id, .KeyString = key, .Modifier = modifier, .Active = True}
        End Function

        <Fact>
        Public Sub TheSameKeyAndModifierTwiceIsRefused()
            Dim finder As New ShortCutsDuplicateFinder()
            Dim clash = {Item(1, "K", Modifier.Alt), Item(2, "K", Modifier.Alt)}

            Assert.Throws(Of DuplicateKeyCombinationException)(Sub() finder.AssertNoDuplicates(clash))
        End Sub

        <Fact>
        Public Sub AnotherModifierOrAnUnsetItemDoesNotClash()
            Dim finder As New ShortCutsDuplicateFinder()
            Dim shortcuts = {Item(1, "K", Modifier.Alt), Item(2, "K", Modifier.Shift), Item(3, Nothing, Nothing), Item(4, Nothing, Nothing)}

            finder.AssertNoDuplicates(shortcuts)
        End Sub

        <Fact>
        Public Sub ATwiceUsedIdIsReportedBeforeTheKeys()
            Dim finder As New ShortCutsDuplicateFinder()
            Dim shortcuts = {Item(7, "K", Modifier.Alt), Item(7, "K", Modifier.Alt)}

            Assert.Throws(Of DuplicateIDException)(Sub() finder.AssertNoDuplicates(shortcuts))
        End Sub

        <Fact>
        Public Sub TheTextOfASetItemNamesCtrlItsModifierAndItsKey()
            Assert.Equal("Ctrl+Alt+K", Item(1, "K", Modifier.Alt).KeyWithModifiers)
            ' An item without a key has no text.
            Assert.Equal("", Item(2, Nothing, Modifier.Alt).KeyWithModifiers)
        End Sub
    End Class
End Namespace
