' Adapts a Word application object to the shared IOfficeApplication interface, mirroring the
' PowerPoint wrapper with Word-specific choices. The active window is read defensively, so a
' failing COM call becomes Nothing and window lookup falls back to an application-level wrapper.
' Window keys depend on the running Office major version, and whether windows are handled
' separately follows Word's own taskbar setting, so both answers can change with the host
' configuration rather than being fixed.
Imports LorviLin.Common.Enums
Imports LorviLin.Engine.Tools.Extensions.Word
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeWindow

Namespace Tools.OfficeWrapper.OfficeApplication
    Partial Friend Class WordApplication
        Implements IOfficeApplication

        Private ReadOnly _appW As Microsoft.Office.Interop.Word.Application

        Public Sub New(application As Microsoft.Office.Interop.Word.Application)
            _appW = application
        End Sub

        Public ReadOnly Property ApplicationType As OfficeAppType = OfficeAppType.Word Implements IOfficeApplication.ApplicationType

        Private Function IOfficeApplication_GetActiveWindow() As Object Implements IOfficeApplication.GetActiveWindow
            Try
                ' Any exception from ActiveWindow is swallowed and turned into Nothing, which
                ' GetActiveWindowAsOfficeWindow treats the same as having no active window.
                Return _appW.ActiveWindow
            Catch
                Return Nothing
            End Try
        End Function

        Private Function IOfficeApplication_GetActiveWindowAsOfficeWindow() As IOfficeWindow Implements IOfficeApplication.GetActiveWindowAsOfficeWindow
            Dim activeWindow = DirectCast(IOfficeApplication_GetActiveWindow(), Microsoft.Office.Interop.Word.Window)
            If activeWindow IsNot Nothing Then
                Return New WordWindow(activeWindow)
            End If
            ' Reached when no active window could be read; wraps the application so callers still
            ' get a non-Nothing window object.
            Return New WordApplicationWindow(_appW)
        End Function

        Public Function GetDocuments() As IList(Of IOfficeDocumentWrapper) Implements IOfficeApplication.GetDocuments
            ' The Documents collection is first materialised with the ToList extension, then each
            ' document is wrapped and upcast to the interface.
            Return _appW.Documents.ToList().Select(Of WordDocumentWrapper)(Function(d) New WordDocumentWrapper(d)).Cast(Of IOfficeDocumentWrapper).ToList()
        End Function

        Public Function GetActiveDocument() As IOfficeDocumentWrapper Implements IOfficeApplication.GetActiveDocument
            Return New WordDocumentWrapper(_appW.ActiveDocument)
        End Function

        Public Function CountWindows(doc As Object) As Integer Implements IOfficeApplication.CountWindows
            Dim document = DirectCast(doc, Microsoft.Office.Interop.Word.Document)
            Return document.Windows.Count
        End Function

        Private Function IOfficeApplication_GetDocumentsCount() As Integer Implements IOfficeApplication.GetDocumentsCount
            ' Reads Documents.Count directly instead of building the list, so no wrappers are
            ' created just to count.
            Return _appW.Documents.Count
        End Function

        Private Function IOfficeApplication_GetWindowsCount() As Integer Implements IOfficeApplication.GetWindowsCount
            Return _appW.Windows.Count
        End Function

        Private Function IOfficeApplication_GetWindowToKeyDelegate() As Func(Of Object, Object) Implements IOfficeApplication.GetWindowToKeyDelegate
            ' The Object argument is cast to a Word Window before keying, so this delegate only
            ' accepts raw interop windows.
            Return Function(obj) WindowToKey(DirectCast(obj, Microsoft.Office.Interop.Word.Window))
        End Function

        Public Shared Function WindowToKey(window As Microsoft.Office.Interop.Word.Window) As Object
            ' With a major version of 15 or higher the key is the window's BackwardCompatibleHwnd
            ' value, otherwise the window object itself; for example, a reported version of 16
            ' takes the handle branch and 14 returns the object.
            If OfficeVersionHelper.GetMajorVersionNumber() >= 15 Then
                Return window.BackwardCompatibleHwnd
            End If
            Return window
        End Function

        Private Function IOfficeApplication_NeedToHandleWindowsSeparately() As Boolean Implements IOfficeApplication.NeedToHandleWindowsSeparately
            ' Follows Word's ShowWindowsInTaskbar option, so the answer can change while the
            ' application runs if that option is toggled.
            Return _appW.ShowWindowsInTaskbar
        End Function

        Public Function OnDocCloseRemovePanes() As Boolean Implements IOfficeApplication.OnDocCloseRemovePanes
            Return True
        End Function

        Public Sub Quit() Implements IOfficeApplication.Quit
            ' The cast to _Application selects the Quit method, since the Word Application interop
            ' type also exposes a Quit event of the same name.
            DirectCast(_appW, Microsoft.Office.Interop.Word._Application).Quit()
        End Sub

        Private ReadOnly Property IOfficeApplication_CalledActiveWindowFromTheCode As Boolean Implements IOfficeApplication.CalledActiveWindowFromTheCode
            Get
                Return False
            End Get
        End Property
    End Class
End Namespace
