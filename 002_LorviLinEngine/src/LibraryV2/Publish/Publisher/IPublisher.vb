' Publishers return the resulting distant storage unit asynchronously; the parameterized variant
' adds an outdated-notification flag and a storage unit name.
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits

Namespace LibraryV2.Publish.Publisher
	Public Interface IPublisher

		Function PublishAsync() As Task(Of IDistantStorageUnit)
		Function IsOverrideUnNecessaryOrAuthorizedByUser() As Boolean
	End Interface

	Public Interface IPublisherWithParameters
		Inherits IPublisher
		Property NotifyWhenOutdated() As Boolean
		Sub SetStorageUnitName(name As String)
	End Interface
End Namespace
