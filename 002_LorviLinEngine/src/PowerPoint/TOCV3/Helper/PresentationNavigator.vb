' Switches the PowerPoint window to slide master view and selects the agenda storage layout of a
' requested type, then raises MasterViewActivatedAndLayoutSelected. The layout is looked up among
' the presentation's agenda layouts. A failed lookup is logged and treated as having no layout,
' which ends the call before the view changes.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.TOCV3.Helper
    Public Class PresentationNavigator
        Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application
        Private ReadOnly _activePresentation As Microsoft.Office.Interop.PowerPoint.Presentation

        ''' <summary>
        ''' Holds the layout from the last request, or Nothing after a failed lookup.
        ''' </summary>
        Private _layoutToSelect As Microsoft.Office.Interop.PowerPoint.CustomLayout
        ''' <summary>
        ''' Raised only after the view switch and the selection have both run; it is not raised when
        ''' no layout is found.
        ''' </summary>
        Public Event MasterViewActivatedAndLayoutSelected()

        Public Sub New(application As Microsoft.Office.Interop.PowerPoint.Application, activePresentation As Microsoft.Office.Interop.PowerPoint.Presentation)
            _application = application
            _activePresentation = activePresentation
        End Sub

        ''' <summary>
        ''' Shows the agenda storage layout of the given type in the master view, so that the user
        ''' edits its shapes. Nothing happens when the presentation has no such layout.
        ''' </summary>
        Public Sub GoToTocLayout(layoutType As TocTemplateShape.TemplateUseType)
            _layoutToSelect = GetLayoutOrNothing(layoutType)
            If _layoutToSelect Is Nothing Then Return

            ' The view is switched only when the active pane is not already in slide master view.
            If GetActiveViewType() <> Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewSlideMaster Then
                _application.ActiveWindow.ViewType = Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewSlideMaster
            End If
            _layoutToSelect.Select()
            RaiseEvent MasterViewActivatedAndLayoutSelected()
        End Sub

        Private Function GetLayoutOrNothing(layoutType As TocTemplateShape.TemplateUseType) As Microsoft.Office.Interop.PowerPoint.CustomLayout
            ' Any exception from the lookup is caught and logged with the layout type, so
            ' GoToTocLayout sees Nothing instead of an error.
            Try
                Dim storageCustomLayouts = _activePresentation.GetTocLayouts()
                Dim customLayout = TocLayoutHelper.GetStorageLayout(layoutType, storageCustomLayouts)
                Return customLayout
            Catch ex As Exception
                Log.Error($"[Edit Agenda] Could not find layout {layoutType}.", ex)
                Return Nothing
            End Try
        End Function

        Private Function GetActiveViewType() As Microsoft.Office.Interop.PowerPoint.PpViewType
            ' The view type is read from the active pane, not from the window itself.
            Dim ActiveWindow As Microsoft.Office.Interop.PowerPoint.DocumentWindow = _application.ActiveWindow
            Dim ActivePane As Microsoft.Office.Interop.PowerPoint.Pane = ActiveWindow.ActivePane
            Return ActivePane.ViewType
        End Function
    End Class
End Namespace
