Imports System.Globalization
Imports LorviLin.Stats.Tracking

Namespace Activation.UI
    ''' <summary>
    ''' How long a window stayed open, in whole seconds, for the statistics of its action.
    ''' </summary>
    Public Class WindowDurationMetadata
        Implements IMetadata

        Public ReadOnly Property Metadata As String() Implements IMetadata.Metadata

        Public Sub New(duration As TimeSpan)
            Metadata = {CInt(Math.Round(duration.TotalSeconds)).ToString(CultureInfo.InvariantCulture)}
        End Sub
    End Class
End Namespace
