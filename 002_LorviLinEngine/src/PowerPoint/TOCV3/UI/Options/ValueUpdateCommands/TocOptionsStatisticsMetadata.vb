Imports LorviLin.Stats.Tracking

Namespace PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
''' <summary>
''' The statistic sent with an agenda option change: the option's new value, as "True" or "False".
''' </summary>
Public Class TocOptionsStatisticsMetadata
    Implements IMetadata

    Public ReadOnly Property Metadata As String() Implements IMetadata.Metadata

    Public Sub New(newValue As Boolean)
        Metadata = {newValue.ToString()}
    End Sub
End Class
End Namespace
