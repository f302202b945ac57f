' Adapts a PowerPoint application object to the shared IOfficeApplication interface so callers can
' query documents, windows and counts without knowing the host. Document lists and counts both go
' through AccessiblePresentations(False), so the count agrees with the list length. Window lookup
' first refuses to hand out a window while any slide show is running, then prefers the active
' document window and falls back to an application-level window. The fixed answers for window
' keys, separate window handling and pane removal tell host-agnostic callers how to treat
' PowerPoint windows.
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeWindow

Namespace Tools.OfficeWrapper.OfficeApplication
    Partial Friend Class PptApplication
        Implements IOfficeApplication

        Private ReadOnly _appP As Microsoft.Office.Interop.PowerPoint.Application

        Public Sub New(application As Microsoft.Office.Interop.PowerPoint.Application)
            _appP = application
        End Sub

        Public ReadOnly Property ApplicationType As OfficeAppType = OfficeAppType.PowerPoint Implements IOfficeApplication.ApplicationType

        Public Function GetDocuments() As IList(Of IOfficeDocumentWrapper) Implements IOfficeApplication.GetDocuments
            ' Each presentation is wrapped, then cast to the interface so the result is an IList
            ' of the interface type rather than of the concrete wrapper.
            Return _appP.AccessiblePresentations(False).Select(Of PowerPointPresentationWrapper)(Function(p) New PowerPointPresentationWrapper(p)).Cast(Of IOfficeDocumentWrapper).ToList()
        End Function

        Public Function GetActiveDocument() As IOfficeDocumentWrapper Implements IOfficeApplication.GetActiveDocument
            Return New PowerPointPresentationWrapper(_appP.ActivePresentation)
        End Function

        Public Function CountWindows(doc As Object) As Integer Implements IOfficeApplication.CountWindows
            ' The caller must pass the raw interop Presentation, not a
            ' PowerPointPresentationWrapper; any other object fails the DirectCast.
            Dim presentation = DirectCast(doc, Microsoft.Office.Interop.PowerPoint.Presentation)
            Return presentation.Windows.Count
        End Function

        Private Function IOfficeApplication_GetActiveWindow() As Object Implements IOfficeApplication.GetActiveWindow
            Return _appP.TryGetActiveWindow()
        End Function

        Private Function IOfficeApplication_GetActiveWindowAsOfficeWindow() As IOfficeWindow Implements IOfficeApplication.GetActiveWindowAsOfficeWindow
            ' Any open slide show window, counted across the whole application, makes this return
            ' Nothing after logging, so callers must handle a missing window.
            Dim slideShowSettings = _appP.SlideShowWindows
            If slideShowSettings.Count <> 0 Then
                Log.Info("Notification not shown: Slide Show View detected.")
                Return Nothing
            End If
            ' DirectCast lets a Nothing result through, which sends control to the
            ' application-window fallback below.
            Dim activeWindow = DirectCast(IOfficeApplication_GetActiveWindow(), Microsoft.Office.Interop.PowerPoint.DocumentWindow)
            If activeWindow IsNot Nothing Then
                Return New PowerpointWindow(activeWindow)
            End If
            Return New PowerpointApplicationWindow(_appP)
        End Function

        Private Function IOfficeApplication_GetDocumentsCount() As Integer Implements IOfficeApplication.GetDocumentsCount
            Return _appP.AccessiblePresentations(False).Count
        End Function

        Private Function IOfficeApplication_GetWindowsCount() As Integer Implements IOfficeApplication.GetWindowsCount
            Return _appP.Windows.Count
        End Function

        ''' <summary>
        ''' PowerPoint windows are keyed by the interop window object itself, whereas the Word
        ''' wrapper may key by a window handle.
        ''' </summary>
        Public Shared Function WindowToKey(window As Object) As Object
            Return window
        End Function

        Private Function IOfficeApplication_GetWindowToKeyDelegate() As Func(Of Object, Object) Implements IOfficeApplication.GetWindowToKeyDelegate
            Return AddressOf WindowToKey
        End Function

        Private Function IOfficeApplication_NeedToHandleWindowsSeparately() As Boolean Implements IOfficeApplication.NeedToHandleWindowsSeparately
            ' PowerPoint returns a constant True here, while the Word wrapper's answer depends on
            ' its taskbar setting.
            Return True
        End Function

        Public Function OnDocCloseRemovePanes() As Boolean Implements IOfficeApplication.OnDocCloseRemovePanes
            ' Returns False where the Word wrapper returns True, so callers that branch on this
            ' treat PowerPoint document closes differently.
            Return False
        End Function

        Public Sub Quit() Implements IOfficeApplication.Quit
            _appP.Quit()
        End Sub

        Private ReadOnly Property IOfficeApplication_CalledActiveWindowFromTheCode As Boolean Implements IOfficeApplication.CalledActiveWindowFromTheCode
            Get
                Return False
            End Get
        End Property
    End Class
End Namespace
