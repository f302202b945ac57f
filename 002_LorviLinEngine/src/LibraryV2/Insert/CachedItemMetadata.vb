' Supplies the stored item's metadata as a one-element array when the effective account settings
' turn on library metadata tracking, and an empty array otherwise. The value is fixed when the
' object is built.
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Insert
Public Class CachedItemMetadata: Implements IMetadata

	Public Sub New(cachedShape As ICache(Of IStoredItem))
		If LorviLin.Engine.Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.TrackLibraryMetadata Then
			_Metadata = New String() {cachedShape.GetStoredItemMetadata()}
		Else
			_Metadata = New String() {}
		End If
	End Sub

	Public ReadOnly Property Metadata As String() Implements IMetadata.Metadata
End Class
End Namespace
