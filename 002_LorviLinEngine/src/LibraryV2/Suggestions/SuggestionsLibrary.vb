' Decides whether the current user can submit suggestions and see them, from the suggestions path
' in the effective settings and the accessibility of the library root built from it.
' RefreshCanSuggest computes both flags through one shared lazy writability probe, then raises
' CanSuggestRefreshed. Both flags stay False until the first refresh. The extension module
' recognises suggestion roots by the friendly name given here.
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Common.SharePoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Common.Logging

Namespace LibraryV2.Suggestions
    Public Class SuggestionsLibrary
        Implements ISuggestionsLibrary

        Private ReadOnly _effectiveSettings As IEffectiveSettings

        ''' <summary>
        ''' Every root built by BuildLibraryRoot carries this name, and IsSuggestionsLibrary matches
        ''' roots on it alone.
        ''' </summary>
        Friend Const LibraryRootFriendlyName As String = "LorviLin_Suggestions"

        Public ReadOnly Property CanSuggest As Boolean = False Implements ISuggestionsLibrary.CanSuggest
        Public ReadOnly Property CanSeeSuggestions As Boolean = False
        Public Event CanSuggestRefreshed As EventHandler Implements ISuggestionsLibrary.CanSuggestRefreshed


        Public ReadOnly Property Path As String
            Get
                ' An unset path yields "" instead of being normalized, and both permission checks
                ' treat that as having no suggestions library.
                If String.IsNullOrEmpty(_effectiveSettings.LibrarySuggestionsPath) Then Return ""
                Return _effectiveSettings.LibrarySuggestionsPath.ToStructuredPath().GetNormalizedExpandedPath()
            End Get
        End Property

        Public Shared Function Build() As SuggestionsLibrary
            Return New SuggestionsLibrary(Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance)
        End Function

        Public Sub New(effectiveSettings As IEffectiveSettings)
            _effectiveSettings = effectiveSettings
        End Sub

        Public Sub RefreshCanSuggest()
            ' The Lazy probes the library at most once per refresh, and not at all when the path
            ' is empty, because both getters return early before reading Value.
            Dim lazyIsWritable = New Lazy(Of Boolean)(AddressOf IsSuggestionLibraryWritable)
            _CanSuggest = GetCanSuggest(lazyIsWritable)
            _CanSeeSuggestions = GetCanSeeSuggestions(lazyIsWritable)
            ' Handlers are raised only after both flags are updated, so they read a consistent
            ' pair.
            RaiseEvent CanSuggestRefreshed(Me, Nothing)
        End Sub

        Private Function GetCanSuggest(lazyIsWritable As Lazy(Of Boolean)) As Boolean
            If String.IsNullOrEmpty(Me.Path) Then Return False
            Return lazyIsWritable.Value
        End Function

        Private Function GetCanSeeSuggestions(lazyIsWritable As Lazy(Of Boolean)) As Boolean
            ' Seeing suggestions also needs the admin or integrator option; with it, the result
            ' equals CanSuggest's cached writability.
            If Not Tools.Licensing.OptionSystem.IsAdminOrIntegrator OrElse String.IsNullOrEmpty(Me.Path) Then Return False
            Return lazyIsWritable.Value
        End Function

        ''' <summary>
        ''' Existence, accessibility and read-only state are checked in that order, and the first
        ''' failure is logged and gives False.
        ''' </summary>
        Private Function IsSuggestionLibraryWritable() As Boolean
            ' This is reached only after Path was found non-empty, which means the settings path
            ' is set, so BuildLibraryRoot returns a root here.
            Dim accessibility = BuildLibraryRoot().Accessibility
            If Not accessibility.LibraryExists Then
                Log.Info($"Suggestions library {Me.Path} does not exist")
                Return False
            End If
            If Not accessibility.LibraryIsAccessible Then
                Log.Info($"Suggestions library {Me.Path} is not accessible")
                Return False
            End If
            If accessibility.LibraryIsReadOnly Then
                Log.Info($"Suggestions library {Me.Path} is read only")
                Return False
            End If

            Return True
        End Function

        Public Function BuildLibraryRoot() As ILibraryRoot
            Dim librarySuggestionsPath = _effectiveSettings.LibrarySuggestionsPath
            ' Nothing is returned when no suggestions path is configured.
            If String.IsNullOrEmpty(librarySuggestionsPath) Then Return Nothing
            Dim librarySuggestionsPathType = _effectiveSettings.LibrarySuggestionsPathType
            Return LibraryRootFactory.Build(LibraryRootFriendlyName, librarySuggestionsPath, librarySuggestionsPathType)
        End Function


    End Class

    Public Module ExtensionsForSuggestionsLibrary
        <Runtime.CompilerServices.Extension>
        Public Function IsSuggestionsLibrary(libraryRoot As ILibraryRoot) As Boolean
            Return libraryRoot.FriendlyName = SuggestionsLibrary.LibraryRootFriendlyName
        End Function
    End Module
End Namespace
