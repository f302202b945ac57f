' Serializable record of a notification as written to the library root. Each notification class
' fills it in ToDto, and NotificationFactory.CreateFromDto reads NotificationType to rebuild the
' matching class.
Imports System.ComponentModel
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes

Namespace LibraryV2.Notifications
    <Serializable, SerializedInAttribute(ID:="NotificationsPersistence", [Method]:=Common.Attributes.Method.Serialization, Details:="Stored in the library root")>
    Public Class NotificationDTO

        Public ReadOnly Property NotificationDate As Date
        Public ReadOnly Property IsSubItem As Boolean
        Public ReadOnly Property Id As String
        Public ReadOnly Property Username As String
        Public ReadOnly Property Recipient As String

        ''' <summary>
        ''' Marks 0 as this member's default value for Json.NET settings that ignore or populate
        ''' defaults.
        ''' </summary>
        <DefaultValue(0)>
        Public ReadOnly Property NotificationType As NotificationTypes


        ''' <summary>
        ''' Json.NET builds instances through this constructor, matching JSON properties to
        ''' parameter names, because the properties have no setters.
        ''' </summary>
        <JsonConstructor>
        Public Sub New(notificationType As NotificationTypes, username As String, recipient As String, notificationDate As Date, isSubItem As Boolean, id As String)
            Me.NotificationType = notificationType
            Me.Username = username
            Me.Recipient = recipient
            Me.NotificationDate = notificationDate
            Me.IsSubItem = isSubItem
            Me.Id = id
        End Sub

        ''' <summary>
        ''' Type, names and IsSubItem keep their defaults, so NotificationType is the enum's zero
        ''' value.
        ''' </summary>
        Friend Sub New(id As String, notificationDate As Date)
            Me.Id = id
            Me.NotificationDate = notificationDate
        End Sub
    End Class
End Namespace
