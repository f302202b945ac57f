' Pairs a display label with an icon type for one publish entry; both stay settable after
' construction.
Namespace PowerPoint.Templates.UI.Publish
    Public Class ModifiedItemViewModel
        Implements IModifiedItemViewModel

        Public Sub New(label As String, publishIconType As PublishIconType)
            Me.Label = label
            Me.PublishIconType = publishIconType
        End Sub

        Public Property Label As String

        Public Property PublishIconType As PublishIconType
    End Class


End Namespace
