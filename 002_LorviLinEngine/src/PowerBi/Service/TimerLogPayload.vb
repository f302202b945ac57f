' Carries one timing record (engine, screenshot, operation and a time value) as a data contract,
' so a DataContract serializer writes exactly these four marked properties.
Imports System.Runtime.Serialization

Namespace PowerBi.Service
<DataContract>
Friend Class TimerLogPayload
    <DataMember>
    Public Property EngineId As String

    <DataMember>
    Public Property ScreenshotId As String

    <DataMember>
    Public Property Operation As String

    <DataMember>
    Public Property Time As Long

    ''' <summary>
    ''' DataContract deserialization does not run constructors, so objects read back skip this code.
    ''' </summary>
    Public Sub New(engineId As String, screenshotId As String, operation As String, time As Long)
        Me.EngineId = engineId
        Me.ScreenshotId = screenshotId
        Me.Operation = operation
        Me.Time = time
    End Sub
End Class
End Namespace
