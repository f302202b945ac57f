' Reads and writes whether the active document's window always shows field shading, which the rest
' of the code treats as text link highlighting. Every write raises HighlightTextLinkChanged, even
' when the value does not change.
Namespace Word.TextLinkHighlight
Public Class TextLinkHightlightService
    Private ReadOnly _application As Microsoft.Office.Interop.Word.Application
    Public Event HighlightTextLinkChanged()

    Public Sub New(application As Microsoft.Office.Interop.Word.Application)
        _application = application
    End Sub

    Public Property HighlightTextLink As Boolean
        Get
            ' Reads True only for the always setting; both when-selected and never shading read as
            ' False.
            Return _application.ActiveDocument.
                                ActiveWindow.View.
                                FieldShading = Microsoft.Office.Interop.Word.WdFieldShading.wdFieldShadingAlways
        End Get
        Set
            If Value Then
                _application.ActiveDocument.
                                ActiveWindow.View.
                                FieldShading = Microsoft.Office.Interop.Word.WdFieldShading.wdFieldShadingAlways
            Else
                ' False selects when-selected shading rather than none, so shading still appears
                ' on selected fields.
                _application.ActiveDocument.
                                ActiveWindow.View.
                                FieldShading = Microsoft.Office.Interop.Word.WdFieldShading.wdFieldShadingWhenSelected
            End If

            RaiseEvent HighlightTextLinkChanged()
        End Set
    End Property
End Class
End Namespace
