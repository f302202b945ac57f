' Keeps a user's shortcut list for one application, together with the ribbon tab keytip, in XML
' settings. The list is either cloned from the shortcuts defined in code or deserialized and then
' bound to them through AfterDeserialize. UpdateHandlersDescriptionsAndNames,
' AddMissingShortcutItems and Reset all read those code defaults, which are not serialized, so
' they rely on the defaults set by the second constructor or by AfterDeserialize. Reset rebuilds
' key assignments from the code defaults overlaid by team defaults.
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Language

Namespace Tools.ShortCuts
    <Serializable>
    <SerializedIn("Settings")>
    Public Class ShortCuts

        Public Property ShortCutsList As List(Of ShortCutItem)
        Public Property Application As SupportedApplications

        ''' <summary>
        ''' Defaults to "U" through the parameterless constructor, which both constructors run.
        ''' </summary>
        Public Property LorviLinTabKeytip As String

        ''' <summary>
        ''' <paramref name="defaultShortCutsInCode"></paramref> never changes, so it is not serialized
        ''' </summary>
        Private _defaultShortCutsInCode As IReadOnlyList(Of ShortCutItem)

        Public Sub New()
            ShortCutsList = New List(Of ShortCutItem)
            LorviLinTabKeytip = "U"
        End Sub

        Public Sub New(defaultShortCutsInCode As IReadOnlyList(Of ShortCutItem), category As SupportedApplications)
            Me.New()

            Application = category
            _defaultShortCutsInCode = defaultShortCutsInCode
            ' The list holds clones, so user edits never change the code defaults.
            ShortCutsList = CreateCopy(defaultShortCutsInCode)
        End Sub


        Private Function CreateCopy(defaultShortCutsInCode As IReadOnlyList(Of ShortCutItem)) As List(Of ShortCutItem)
            Return defaultShortCutsInCode.Select(Function(s) s.Clone()).ToList()
        End Function


        Private Function GetDefaultShortCutsForTeam() As IReadOnlyList(Of ShortCutItem)
            ' Team defaults come from an IShortCutsInitializer resolved through the Ninject
            ' kernel. When it returns Nothing, an empty list is used and reset falls back to the
            ' code defaults alone.
            Dim shortCutsInitializer As IShortCutsInitializer = NinjectHelpers.NinjectKernel.Get(Of IShortCutsInitializer)()
            Dim shortCutsForTeamOrNothing As ShortCuts = shortCutsInitializer.GetShortcutsOrNothing(Application, True, _defaultShortCutsInCode)
            If shortCutsForTeamOrNothing IsNot Nothing Then
                Return shortCutsForTeamOrNothing.ShortCutsList
            Else
                Return New List(Of ShortCutItem)
            End If
        End Function

        ''' <summary>
        ''' Builds a map from ID to key combination: code defaults first, then each team shortcut
        ''' overriding them. For example, with code defaults 1=(A,Shift) and 2=(B,Shift) and a team
        ''' entry 2=(A,Shift), entry 1 is removed and the map holds only 2=(A,Shift). Reset
        ''' therefore leaves shortcut 1 unassigned.
        ''' </summary>
        Private Function GetResetShortcutsKeyCombinations() As Dictionary(Of Integer, (Key As String, Modifier As Modifier))
            Dim shortCutsForTeam As IReadOnlyList(Of ShortCutItem) = GetDefaultShortCutsForTeam()
            Dim shortCutIdToKeyCombination As Dictionary(Of Integer, (Key As String, Modifier As Modifier)) = New Dictionary(Of Integer, (Key As String, Modifier As Modifier))()
            For Each shortCut As ShortCutItem In _defaultShortCutsInCode
                ' Modifier.Value throws if a code default has no modifier.
                shortCutIdToKeyCombination(shortCut.ID) = (shortCut.KeyString, shortCut.Modifier.Value)
            Next

            For Each shortCut As ShortCutItem In shortCutsForTeam
                ' Other IDs already holding the team shortcut's exact key and modifier are
                ' dropped, so no two IDs end up sharing a combination.
                Dim kvpsWithSameKey As List(Of KeyValuePair(Of Integer, (Key As String, Modifier As Modifier))) = shortCutIdToKeyCombination.Where(
                     Function(kvp) kvp.Key <> shortCut.ID AndAlso
                                                                    kvp.Value.Key = shortCut.KeyString AndAlso
                                                                    kvp.Value.Modifier = shortCut.Modifier.Value).ToList()
                For Each kvp As KeyValuePair(Of Integer, (Key As String, Modifier As Modifier)) In kvpsWithSameKey
                    shortCutIdToKeyCombination.Remove(kvp.Key)
                Next

                shortCutIdToKeyCombination(shortCut.ID) = (shortCut.KeyString, shortCut.Modifier.Value)
            Next
            Return shortCutIdToKeyCombination
        End Function

        ''' <summary>
        ''' Single throws when a default's ID is missing from ShortCutsList or appears more than
        ''' once, so every default ID must be present exactly once.
        ''' </summary>
        Public Sub UpdateHandlersDescriptionsAndNames()
            For Each shortCut As ShortCutItem In _defaultShortCutsInCode
                Dim shortCutToUpdate As ShortCutItem = ShortCutsList.Single(Function(shc) shc.ID = shortCut.ID)
                shortCutToUpdate.Handler = shortCut.Handler
                shortCutToUpdate.Description = shortCut.Description
                shortCutToUpdate.Name = shortCut.Name
            Next
        End Sub

        ''' <summary>
        ''' Adds a clone of each default whose ID is absent from the list. If its key combination is
        ''' already used by an existing item, the clone is added unassigned instead of creating a
        ''' clash.
        ''' </summary>
        Public Sub AddMissingShortcutItems()
            For Each defaultShortcut As ShortCutItem In _defaultShortCutsInCode
                If Not ShortCutsList.Any(Function(shc) shc.ID = defaultShortcut.ID) Then
                    Dim shortCut As ShortCutItem = defaultShortcut.Clone()
                    If ShortCutsList.Any(Function(sci) sci.KeyString = defaultShortcut.KeyString AndAlso sci.Modifier.Value = defaultShortcut.Modifier.Value) Then
                        Unassign(shortCut)
                    End If
                    ShortCutsList.Add(shortCut)
                End If
            Next
        End Sub

        Public Sub Reset()
            ' The map is computed before anything is unassigned, so the team lookup still sees the
            ' untouched state.
            Dim newKeysPerIDAfterReset As Dictionary(Of Integer, (Key As String, Modifier As Modifier)) = GetResetShortcutsKeyCombinations()

            For Each shc As ShortCutItem In ShortCutsList
                ' Clearing every item first means shortcuts missing from the map stay unassigned
                ' and inactive after the reset.
                Unassign(shc)
            Next

            For Each kvp As KeyValuePair(Of Integer, (Key As String, Modifier As Modifier)) In newKeysPerIDAfterReset
                ' IDs in the map without a matching item in the list are skipped.
                Dim shc = ShortCutsList.SingleOrDefault(Function(sc) sc.ID = kvp.Key)
                If shc IsNot Nothing Then
                    ChangeAssign(shc, kvp.Value.Item1, kvp.Value.Item2)
                End If
            Next
        End Sub

        Friend Sub ChangeAssign(shortCut As ShortCutItem, newKey As String, modifier As Modifier?)
            ' If either modifier is Nothing, the nullable comparison is not True, so clearing an
            ' already clear item still runs the assignments below.
            If shortCut.KeyString = newKey AndAlso shortCut.Modifier = modifier Then
                Return
            End If

            shortCut.KeyString = newKey
            shortCut.Modifier = modifier
            ' Active follows whether a key is assigned, so unassigning also deactivates the item.
            shortCut.Active = newKey IsNot Nothing
        End Sub

        Public Sub Unassign(shortCutItem As ShortCutItem)
            ChangeAssign(shortCutItem, Nothing, Nothing)
        End Sub


        ''' <summary>
        ''' Should be called after deserialization. Any ShortCutItem which is serialized into the file, must implement AfterDeserialize
        ''' </summary>
        Public Sub AfterDeserialize(defaultShortCutsInCode As IReadOnlyList(Of ShortCutItem))
            ' Items whose IDs no longer exist among the code defaults are dropped before each
            ' remaining item converts its stored key.
            ShortCutsList = ShortCutsList.Where(Function(ts) defaultShortCutsInCode.Any(Function(ds) ds.ID = ts.ID)).ToList()
            _defaultShortCutsInCode = defaultShortCutsInCode

            For Each shortCutItem As ShortCutItem In ShortCutsList
                shortCutItem.AfterDeserialize()
            Next
        End Sub
    End Class
End Namespace
