' Generates agenda preview images as a list of byte arrays, cancellable through a token. It
' reports status by inheriting IStatusDisplay and exposes IsGenerating and the master width to
' height ratio.
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition
Public Interface IAgendaPreviewGenerator
    Inherits IStatusDisplay

    Function GetMasterWidthHeightRatio() As Double
    Property IsGenerating As Boolean
    Function GeneratePreviewImages(cancelToken As Threading.CancellationToken) As List(Of Byte())
End Interface
End Namespace
