' Keeps the prepare zoom setting as a lazily loaded singleton stored as clean.xml in the Excel
' customization folder. Instance loads it on first access. A missing or unreadable file gives
' defaults, which are written back at once. Every Zoom assignment saves the whole object
' immediately, except while Load is deserializing.
Imports LorviLin.Common
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Logging

Namespace ExcelToolbox.Modeling.Prepare

<Serializable>
<SerializedInAttribute("clean.xml in the configuration")>
Public Class PrepareSettings
    Private _zoom As Integer = 100

    Private Shared _instance As PrepareSettings
    ''' <summary>
    ''' Set during deserialization so that the Zoom setter, which XmlSerializer calls, does not
    ''' write to the file being read.
    ''' </summary>
    Private Shared _loading As Boolean = False

    Public Property Zoom As Integer
        Get
            Return _zoom
        End Get
        Set(value As Integer)
            _zoom = value
            Save()
        End Set
    End Property

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Instance As PrepareSettings
        Get
            If _instance Is Nothing Then
                _instance = Load()
            End If
            Return _instance
        End Get
    End Property

    Private Shared ReadOnly Property StorageFilePath As String
        Get
            Return $"{Common.Config.FileSystem.ExcelCustomization(True)}\clean.xml"
        End Get
    End Property

    Private Shared Function Load() As PrepareSettings
        Try
            _loading = True
            Dim xs As New Xml.Serialization.XmlSerializer(GetType(PrepareSettings))
            Using myStream As New IO.FileStream(StorageFilePath, IO.FileMode.Open)
                Return DirectCast(xs.Deserialize(myStream), PrepareSettings)
            End Using
        Catch ex As Exception
            Log.Error("Prepare settings not found, generating new default ones", ex)
            ' Cleared before Save so that the fresh defaults, with Zoom at 100, are actually
            ' written.
            _loading = False
            Dim settings As New PrepareSettings()
            settings.Save()
            Return settings
        Finally
            _loading = False
        End Try
    End Function

    Private Sub Save()
        If _loading Then
            Return
        End If

        Try
            Dim xs As New Xml.Serialization.XmlSerializer(GetType(PrepareSettings))

            Using sw As New IO.StreamWriter(StorageFilePath)
                xs.Serialize(sw, Me)
            End Using

        Catch ex As Exception
            ' A failed save is only logged, and the value in memory is kept.
            Log.Error("Couldn't save Prepare settings", ex)
        End Try
    End Sub

End Class
End Namespace
