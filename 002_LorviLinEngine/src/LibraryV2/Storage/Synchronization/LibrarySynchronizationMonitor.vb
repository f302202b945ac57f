' Turns events from the synchronizer, the shared uploader and the library roots controller into
' property-change notifications for a bound view. It exposes a busy flag and a status text that
' both combine upload and sync state. It can also start a synchronization over all current library
' roots.
Imports System.ComponentModel
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits

Namespace LibraryV2.Storage.Synchronization
Public Class LibrarySynchronizationMonitor
	Inherits NotifyPropertyChangedBase

	Protected ReadOnly SyncSystem As ISyncSystem
	Protected ReadOnly LibraryRootsController As ILibraryRootsController

	Public Sub New(syncSystem As ISyncSystem, libraryRootsController As ILibraryRootsController)
		Me.SyncSystem = syncSystem
		Me.LibraryRootsController = libraryRootsController
		AddHandler Me.LibraryRootsController.LibraryRootsChanged, AddressOf OnLibraryRootsChanged
		AddHandler Me.SyncSystem.LibrarySynchronizer.CurrentOperationChanged, AddressOf OnCurrentSynchronizationActionChanged
		AddHandler Me.SyncSystem.LibrarySynchronizer.IsSynchronizingChanged, AddressOf OnIsSynchronizingChanged
		AddHandler AsyncUploader.IsUploadingChanged, AddressOf OnIsUploadingChanged
	End Sub

	''' <summary>
	''' Leaves both collaborators Nothing and subscribes to no events. The properties below then
	''' report loading, and FireFullSyncronization does nothing.
	''' </summary>
	Protected Sub New()
	End Sub


	Public ReadOnly Property IsSynchronizingOrUploading As Boolean
		Get
			' Busy whenever there is no sync system, an upload is running, or a single root is
			' syncing. Otherwise it reports whether a multi-root sync is in progress.
			Return If(Me.SyncSystem Is Nothing OrElse AsyncUploader.IsUploading OrElse Me.SyncSystem.LibrarySynchronizer.IsSynchronizingSingleLibraryRoot, True, Me.SyncSystem.LibrarySynchronizer.IsSynchronizingMultipleLibraryRoot)
		End Get
	End Property

	Public ReadOnly Property CurrentSynchronizationAction As String
		Get
			' Precedence is loading first, then uploading, then the synchronizer's own operation
			' text.
			If Me.SyncSystem Is Nothing Then
				Return Messages.LibraryV2.Synchronization.LoadingContent
			End If
			If AsyncUploader.IsUploading Then
				Return Messages.LibraryV2.Publish.UploadingContent
			End If
			Return Me.SyncSystem.LibrarySynchronizer.CurrentOperation
		End Get
	End Property

	''' <summary>
	''' Subscribed in the public constructor but empty here, so derived classes can react to root
	''' changes.
	''' </summary>
	Protected Overridable Sub OnLibraryRootsChanged()
	End Sub

	Private Sub OnCurrentSynchronizationActionChanged()
		NotifyPropertyChanged(NameOf(CurrentSynchronizationAction))
	End Sub

	Private Sub OnIsSynchronizingChanged()
		NotifyPropertyChanged(NameOf(IsSynchronizingOrUploading))
	End Sub

	''' <summary>
	''' Upload state feeds both properties, so both are raised.
	''' </summary>
	Private Sub OnIsUploadingChanged()
		NotifyPropertyChanged(NameOf(IsSynchronizingOrUploading))
		NotifyPropertyChanged(NameOf(CurrentSynchronizationAction))
	End Sub

	Public Sub FireFullSyncronization()
		' When SyncSystem is Nothing, the null-conditional call skips the whole invocation,
		' including GetLibraryRoots.
		Me.SyncSystem?.FireSynchronization(GetLibraryRoots())
	End Sub

	Protected Function GetLibraryRoots() As List(Of ILibraryRoot)
		Return LibraryRootsController.GetLibraryRoots().ToList()
	End Function
End Class
End Namespace
