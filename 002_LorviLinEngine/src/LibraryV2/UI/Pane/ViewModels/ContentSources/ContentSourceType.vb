' Defines a fixed set of content source kinds as shared instances, each marked with whether it
' needs a generator. It also maps a repository content type plus a URL to one of these instances.
' URL checks come before the type checks.
Imports LorviLin.Common.Extensions

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources
	Public Class ContentSourceType
		Public Shared ReadOnly Library As New ContentSourceType(True)
		Public Shared ReadOnly Cv As New ContentSourceType(True)
		Public Shared ReadOnly Tombstone As New ContentSourceType(True)
		Public Shared ReadOnly Image As New ContentSourceType(False)
		Public Shared ReadOnly Logo As New ContentSourceType(True)
		Public Shared ReadOnly SavedSearches As New ContentSourceType(False)
		Public Shared ReadOnly Favorites As New ContentSourceType(False)

		Private Const GettyImages As String = "gettyimages"

		Public ReadOnly Property NeedGenerator As Boolean

		Private Sub New(ByVal needGenerator As Boolean)
			Me.NeedGenerator = needGenerator
		End Sub

		Public Shared Function FromContentTypeAndUrl(ByVal contentType As ContentRepository.Tombstone.Services.ContentType, url As String) As ContentSourceType
			' The gettyimages check is case-sensitive, while the logodatabase check ignores case.
			' A URL match wins over the Cv and Tombstone types, and a null url throws at the first
			' Contains.
			If url.Contains(GettyImages) OrElse contentType = ContentRepository.Tombstone.Services.ContentType.Image Then
				Return Image
			ElseIf url.ContainsWithStringComparison("logodatabase", StringComparison.OrdinalIgnoreCase) OrElse contentType = ContentRepository.Tombstone.Services.ContentType.Logo Then
				Return Logo
			ElseIf contentType = ContentRepository.Tombstone.Services.ContentType.Cv Then
				Return Cv
			ElseIf contentType = ContentRepository.Tombstone.Services.ContentType.Tombstone Then
				Return Tombstone
			Else
				' Any other content type without a matching URL is rejected, so Library,
				' SavedSearches and Favorites are never returned from here.
				Throw New ArgumentException($"Wrong ContentType {contentType}")
			End If
		End Function
	End Class
End Namespace
