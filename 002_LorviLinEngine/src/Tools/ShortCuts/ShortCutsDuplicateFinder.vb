' Validates a shortcut list by throwing on the first duplicate found: first duplicate IDs among
' all items, then duplicate modifier-and-key combinations among items whose keys are set. Both
' checks compare every ordered pair, so the cost grows with the square of the list size.
Namespace Tools.ShortCuts
    Public Class ShortCutsDuplicateFinder : Implements IShortCutsDuplicateFinder
        Public Sub AssertNoDuplicates(shortcuts As IReadOnlyList(Of ShortCutItem)) Implements IShortCutsDuplicateFinder.AssertNoDuplicates
            AssertNoDuplicateID(shortcuts)
            AssertNoDuplicateKeyCombination(shortcuts)
        End Sub

        Private Sub AssertNoDuplicateID(shortCutItems As IReadOnlyList(Of ShortCutItem))
            For Each sci In shortCutItems
                For Each sciToCompare In shortCutItems
                    ' Reference inequality skips comparing an item with itself, so only two
                    ' distinct items with equal IDs trigger the throw.
                    If sci IsNot sciToCompare AndAlso sci.ID = sciToCompare.ID Then
                        Throw New DuplicateIDException(sci.ID)
                    End If
                Next
            Next
        End Sub

        Private Sub AssertNoDuplicateKeyCombination(shortcuts As IReadOnlyList(Of ShortCutItem))
            ' Only items whose IsSet is true are compared, so shortcuts without keys never collide
            ' with each other.
            Dim shortcutWithKeys = shortcuts.Where(Function(s) s.IsSet).ToList()

            For Each shortcut1 In shortcutWithKeys
                For Each shortcut2 In shortcutWithKeys

                    If HaveSameKeyCombination(shortcut1, shortcut2) Then
                        Throw New DuplicateKeyCombinationException(shortcut1.ID, shortcut2.ID, shortcut1.Modifier.Value, shortcut1.KeyString)
                    End If
                Next
            Next
        End Sub

        Private Shared Function HaveSameKeyCombination(s1 As ShortCutItem, s2 As ShortCutItem) As Boolean
            Return s1 IsNot s2 AndAlso s1.KeyString = s2.KeyString AndAlso s1.Modifier.Value = s2.Modifier.Value
        End Function
    End Class
End Namespace
