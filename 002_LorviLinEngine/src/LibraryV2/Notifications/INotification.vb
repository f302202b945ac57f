' Library notifications: INotification exposes an id, timestamp, statistic, visibility for the
' current user and a pending-suggestion flag, converts to a DTO and compares with another;
' IStorableNotification adds a stored file name.
Imports LorviLin.Common.Attributes
Imports LorviLin.Stats.Tracking
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters

Namespace LibraryV2.Notifications
    Public Interface INotification
        ReadOnly Property IsVisibleForCurrentUser() As Boolean
        ReadOnly Property Id As String
        ReadOnly Property TimeStamp As Date
        ReadOnly Property Statistic As LorviLinActions
        ReadOnly Property IsRelatedToAPendingSuggestion As Boolean

        Function ToDto() As NotificationDTO
        Function IsIdenticalTo(other As INotification) As Boolean
    End Interface

    ''' <summary>
    ''' Serialized to JSON as member names through StringEnumConverter, so renaming a member breaks
    ''' reading stored notifications.
    ''' </summary>
    <SerializedIn("NotificationsPersistence", Method.Json, "Stored in the library root")>
    <JsonConverter(GetType(StringEnumConverter))>
    <Serializable>
    Public Enum NotificationTypes
        ItemUpdated
        ReplacementSuggestion
        ReplacementSuggestionAccepted
    End Enum

    Public Interface IStorableNotification
        Inherits INotification

        ReadOnly Property StoredFileName As String

    End Interface
End Namespace
