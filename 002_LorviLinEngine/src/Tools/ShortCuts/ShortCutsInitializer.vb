' Produces the shortcut set for one Office application by trying, in order, the user's saved file,
' the team default file in the config folder, and then the defaults supplied by code. The chosen
' set then has missing items added and its handlers, descriptions and names refreshed. Finally it
' is checked for duplicates, which throws on conflict. Errors while locating or deserializing a
' file are logged and treated like an absent file, so the next source is tried.
Imports LorviLin.Common.Logging

Namespace Tools.ShortCuts
    Public Class ShortCutsInitializer : Implements IShortCutsInitializer
        Private ReadOnly _shortCutsSerializer As IShortCutsSerializer
        Private ReadOnly _serializedShortcutsLocator As ISerializedShortcutsLocator
        Private ReadOnly _shortCutsDuplicateFinder As IShortCutsDuplicateFinder

        Public Sub New(
            shortCutsSerializer As IShortCutsSerializer,
            serializedShortcutsLocator As ISerializedShortcutsLocator,
            shortCutsDuplicateFinder As IShortCutsDuplicateFinder
    )
            _shortCutsSerializer = shortCutsSerializer
            _serializedShortcutsLocator = serializedShortcutsLocator
            _shortCutsDuplicateFinder = shortCutsDuplicateFinder
        End Sub

        Public Function InitializeShortcuts(category As SupportedApplications, defaultShortCutsInCode As IReadOnlyList(Of ShortCutItem)) As ShortCuts Implements IShortCutsInitializer.InitializeShortcuts
            Dim shortCuts = GetOrCreateShortcuts(category, defaultShortCutsInCode)

            ' These two steps run before the duplicate check, so the check sees the list as they
            ' leave it.
            shortCuts.AddMissingShortcutItems()
            shortCuts.UpdateHandlersDescriptionsAndNames()
            _shortCutsDuplicateFinder.AssertNoDuplicates(shortCuts.ShortCutsList)

            Return shortCuts
        End Function

        Private Function GetOrCreateShortcuts(category As SupportedApplications, defaultShortCutsInCode As IReadOnlyList(Of ShortCutItem)) As ShortCuts
            Log.Info("Trying to load user shortcuts")

            Dim userShortCuts = GetShortcutsOrNothing(category, False, defaultShortCutsInCode)
            If userShortCuts IsNot Nothing Then
                Log.Info("User shortcuts found, using them")
                Return userShortCuts
            End If

            Log.Info("Couldn't load user shortcuts, trying team shortcuts")
            Dim teamShortCuts = GetShortcutsOrNothing(category, True, defaultShortCutsInCode)
            If teamShortCuts IsNot Nothing Then
                Log.Info("Team shortcuts found, using them")
                Return teamShortCuts
            End If

            Log.Info("Couldn't load team shortcuts either, using defaults in code")
            ' Code defaults are not read from disk, so this last branch always returns a set.
            Return New ShortCuts(defaultShortCutsInCode, category)
        End Function

        Public Function GetShortcutsOrNothing(
            category As SupportedApplications,
            teamLocation As Boolean,
            defaultShortCutsInCode As IReadOnlyList(Of ShortCutItem)
        ) As ShortCuts Implements IShortCutsInitializer.GetShortcutsOrNothing
            Try
                ' teamLocation True selects the default config folder; False selects the user
                ' folder.
                Dim file As String = _serializedShortcutsLocator.GetSerializationLocation(category, teamLocation)

                ' An absent file returns Nothing without logging an error; only exceptions are
                ' logged.
                If IO.File.Exists(file) Then
                    Log.Info(If(teamLocation, "Shortcuts loaded from default team config", "Shortcuts loaded from user config"))
                    Return _shortCutsSerializer.Deserialize(file, defaultShortCutsInCode)
                End If

            Catch e As Exception
                Log.Error($"couldn't deserialize shortcuts (category = {category}, teamLocation = {teamLocation})", e)
            End Try
            Return Nothing
        End Function
    End Class
End Namespace
