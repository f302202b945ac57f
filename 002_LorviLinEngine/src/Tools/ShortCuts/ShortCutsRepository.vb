' Holds the active shortcut set for the running Office host and saves every change to the user's
' shortcuts file. Initialization asks the initializer for the set and, if that throws, falls back
' to the code defaults. Because assigning the property saves immediately, even the fallback
' defaults end up written to the user folder. The keytip methods read the current set directly, so
' they need initialization first; the key lookup instead returns Nothing when no set exists.
Imports LorviLin.Common.Logging

Namespace Tools.ShortCuts
    Public Class ShortCutsRepository
        Private _currentApplicationShortcuts As ShortCuts
        Public Property CurrentApplicationShortCuts() As ShortCuts
            Get
                Return _currentApplicationShortcuts
            End Get
            Set(value As ShortCuts)
                _currentApplicationShortcuts = value
                ' The value must not be Nothing, because its Application is read to locate the
                ' file; it is always saved to the user location (False), never the team one.
                _shortCutsSerializer.Save(_serializedShortcutsLocator.GetSerializationLocation(_currentApplicationShortcuts.Application, False), _currentApplicationShortcuts)
            End Set
        End Property

        Private ReadOnly _shortcutsInitializer As IShortCutsInitializer
        Private ReadOnly _shortCutsSerializer As IShortCutsSerializer
        Private ReadOnly _serializedShortcutsLocator As ISerializedShortcutsLocator

        Public Sub New(
            shortcutsInitializer As IShortCutsInitializer,
            shortCutsSerializer As IShortCutsSerializer,
            serializedShortcutsLocator As ISerializedShortcutsLocator
    )
            _shortcutsInitializer = shortcutsInitializer
            _shortCutsSerializer = shortCutsSerializer
            _serializedShortcutsLocator = serializedShortcutsLocator
        End Sub

        Public Sub SetLorviLinTabKeytip(lorviLinTabKeytip As String)
            ' Changes the current set in place, then saves it to the user file the same way the
            ' property setter does.
            _currentApplicationShortcuts.LorviLinTabKeytip = lorviLinTabKeytip
            _shortCutsSerializer.Save(_serializedShortcutsLocator.GetSerializationLocation(_currentApplicationShortcuts.Application, False), _currentApplicationShortcuts)
        End Sub

        Public Function GetLorviLinTabKeytip() As String
            Return _currentApplicationShortcuts.LorviLinTabKeytip
        End Function

        Public Function GetCurrentApplicationShortCutKeyByID(shortCutID As Integer) As String
            Dim shortCuts = _currentApplicationShortcuts
            If shortCuts IsNot Nothing Then
                ' SingleOrDefault throws if more than one active, set item has this ID; an
                ' inactive or unset item gives Nothing.
                Dim shortCut = shortCuts.ShortCutsList.SingleOrDefault(Function(shc) shc.ID = shortCutID AndAlso shc.ActiveAndSet)

                If shortCut IsNot Nothing Then
                    Return shortCut.KeyWithModifiers
                End If
            End If
            Return Nothing
        End Function

        Public Function InitializeApplicationShortCuts(category As SupportedApplications, defaultShortCutsInCode As IReadOnlyList(Of ShortCutItem)) As ShortCuts
            Try
                CurrentApplicationShortCuts = _shortcutsInitializer.InitializeShortcuts(category, defaultShortCutsInCode)
            Catch ex As Exception
                Log.Error("Exception during shortcut initialization. Fallback to default shortcuts from code.", ex)
                ' This fallback set is built directly, so it skips the missing-item completion and
                ' duplicate check that the initializer performs.
                CurrentApplicationShortCuts = New ShortCuts(defaultShortCutsInCode, category)
            End Try

            Return CurrentApplicationShortCuts
        End Function
    End Class
End Namespace
