Imports LorviLin.Common.Attributes

Namespace Activation
    ''' <summary>
    ''' A feature's name and the UTC time it was recorded, such as when an assistant window was
    ''' first shown. Kept in the system state so a window is shown only once.
    ''' </summary>
    <Serializable>
    <SerializedIn("SystemState", Method.Serialization)>
    Public Class FeatureTimestamp
        Public Property FeatureName As String
        Public Property Timestamp As DateTime

        ''' <summary>For serializers.</summary>
        Public Sub New()
        End Sub

        Public Sub New(featureName As String, timestamp As DateTime)
            Me.FeatureName = featureName
            Me.Timestamp = timestamp
        End Sub

        ''' <summary>Two timestamps are equal when they name the same feature at the same time, so Union keeps one of each.</summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, FeatureTimestamp)
            Return other IsNot Nothing AndAlso other.FeatureName = FeatureName AndAlso other.Timestamp = Timestamp
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return If(FeatureName, "").GetHashCode() Xor Timestamp.GetHashCode()
        End Function
    End Class
End Namespace
