' Wraps one line style for gallery display and use. The tip and super tip are read straight from
' the style. The preview picture is rendered on first request and then cached. Applying the style
' builds a command that the injected invoker runs on the current selection.
Imports LorviLin.Engine.Excel.Commands
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.OfficeAddin
Imports LorviLin.Stats.Tracking

Namespace Excel.MiseEnPage
Public Class LineStyleViewModel
    Implements ILineStyleViewModel

    Private ReadOnly _previewPicture As Lazy(Of stdole.IPictureDisp)
    Private ReadOnly _lineStyle As LineStyle
    Private ReadOnly _commandInvoker As ILorviLinCommandInvoker

    Friend Sub New(lineStyle As LineStyle, commandInvoker As ILorviLinCommandInvoker)
        _lineStyle = lineStyle
        ' BuildPreview runs only when GetPreview is first called, so building many of these
        ' objects stays cheap. The default Lazy mode also makes that single initialization
        ' thread-safe.
        _previewPicture = New Lazy(Of stdole.IPictureDisp)(AddressOf BuildPreview)
        _commandInvoker = commandInvoker
    End Sub

    Public Function GetPreview() As stdole.IPictureDisp Implements ILineStyleViewModel.GetPreview
        Return _previewPicture.Value
    End Function

    Public Function GetTip() As String Implements ILineStyleViewModel.GetTip
        Return _lineStyle.Name
    End Function

    Public Function GetSuperTip() As String Implements ILineStyleViewModel.GetSuperTip
        Return _lineStyle.SuperTip
    End Function

    Public Sub ApplyToCurrentSelection(actionName As String) Implements ILineStyleViewModel.ApplyToCurrentSelection
        ' A new command is built on each call, carrying the caller's action name and this style.
        ' Running it is left to the invoker.
        Dim command As New SpecificRangeLineStyleCommand(actionName, _lineStyle, LorviLinActions.XlBorders)
        _commandInvoker.Invoke(command)
    End Sub

    Private Function BuildPreview() As stdole.IPictureDisp
        Return OfficeAddin.PictureConverter.ImageToPictureDisp(LineStylePreviewBuilder.BuildPreview(_lineStyle))
    End Function
End Class
End Namespace
