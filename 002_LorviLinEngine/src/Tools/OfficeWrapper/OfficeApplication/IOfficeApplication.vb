' Wraps the running Office application across app types. It counts and lists windows and
' documents, returns the active document and window, and registers handlers for window activate,
' window deactivate and document close. NeedToHandleWindowsSeparately and GetWindowToKeyDelegate
' let callers map a window object to a key object. OnDocCloseRemovePanes tells whether panes are
' removed when a document closes.
Imports LorviLin.Common.Enums
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeWindow

Namespace Tools.OfficeWrapper.OfficeApplication
Public Interface IOfficeApplication
    ReadOnly Property CalledActiveWindowFromTheCode As Boolean
    ReadOnly Property ApplicationType As OfficeAppType
    Function GetWindowsCount() As Integer
    Function GetDocumentsCount() As Integer
    Function GetDocuments() As IList(Of IOfficeDocumentWrapper)
    Function GetActiveDocument() As IOfficeDocumentWrapper
    Function CountWindows(doc As Object) As Integer
    Function GetActiveWindow() As Object
    Function GetActiveWindowAsOfficeWindow() As IOfficeWindow
    Function NeedToHandleWindowsSeparately() As Boolean
    Function GetWindowToKeyDelegate() As Func(Of Object, Object)
    Sub AddWindowActivateHandler(action As Action(Of Object, Object))
    Sub AddWindowDeactivateHandler(action As Action(Of Object, Object))
    Sub AddDocCloseHandler(action As Action(Of Object))

    Function OnDocCloseRemovePanes() As Boolean

    Sub Quit()
End Interface
End Namespace
