Imports System.Runtime.InteropServices
Imports System.Text

Namespace Tools.WindowsAPI
    ''' <summary>
    ''' A native window handle usable as the owner of forms and message boxes, with the window
    ''' lookups the engine makes (by process, class name and title).
    ''' </summary>
    Public Class ManagedWindow
        Implements IWin32Window

        Private Delegate Function EnumWindowsProc(hWnd As IntPtr, lParam As IntPtr) As Boolean

        Public Sub New(handle As IntPtr)
            Me.Handle = handle
        End Sub

        Public ReadOnly Property Handle As IntPtr Implements IWin32Window.Handle

        Public ReadOnly Property ClassName As String
            Get
                Dim buffer As New StringBuilder(256)
                GetClassName(Handle, buffer, buffer.Capacity)
                Return buffer.ToString()
            End Get
        End Property

        Public ReadOnly Property Title As String
            Get
                Dim buffer As New StringBuilder(512)
                GetWindowText(Handle, buffer, buffer.Capacity)
                Return buffer.ToString()
            End Get
        End Property

        ''' <summary>The main window of the Office process the add-in runs in.</summary>
        Public Shared ReadOnly Property OfCurrentProcessMainWindow As ManagedWindow
            Get
                Return New ManagedWindow(Process.GetCurrentProcess().MainWindowHandle)
            End Get
        End Property

        ''' <summary>
        ''' True when the process's main window is disabled, which is what an open modal dialog does.
        ''' </summary>
        Public Shared Function HasModalWindows(process As Process) As Boolean
            Dim mainWindow As IntPtr = process.MainWindowHandle
            Return mainWindow <> IntPtr.Zero AndAlso Not IsWindowEnabled(mainWindow)
        End Function

        ''' <summary>The top-level windows of the given processes that have the class name.</summary>
        Public Shared Function GetWindows(processes As IEnumerable(Of Process), className As String) As IEnumerable(Of ManagedWindow)
            Dim processIds As New HashSet(Of Integer)(processes.Select(Function(p) p.Id))
            Dim found As New List(Of ManagedWindow)
            EnumWindows(Function(hWnd, lParam)
                            Dim processId As Integer
                            GetWindowThreadProcessId(hWnd, processId)
                            Dim window As New ManagedWindow(hWnd)
                            If processIds.Contains(processId) AndAlso window.ClassName = className Then found.Add(window)
                            Return True
                        End Function, IntPtr.Zero)
            Return found
        End Function

        ''' <summary>The windows under a parent that have the class name and title.</summary>
        Public Shared Function GetWindows(parent As IntPtr, className As String, title As String) As IEnumerable(Of ManagedWindow)
            Dim found As New List(Of ManagedWindow)
            EnumChildWindows(parent, Function(hWnd, lParam)
                                         Dim window As New ManagedWindow(hWnd)
                                         If window.ClassName = className AndAlso window.Title = title Then found.Add(window)
                                         Return True
                                     End Function, IntPtr.Zero)
            Return found
        End Function

        <DllImport("user32.dll")>
        Private Shared Function EnumWindows(lpEnumFunc As EnumWindowsProc, lParam As IntPtr) As Boolean
        End Function

        <DllImport("user32.dll")>
        Private Shared Function EnumChildWindows(hWndParent As IntPtr, lpEnumFunc As EnumWindowsProc, lParam As IntPtr) As Boolean
        End Function

        <DllImport("user32.dll")>
        Private Shared Function GetWindowThreadProcessId(hWnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer
        End Function

        <DllImport("user32.dll", CharSet:=CharSet.Unicode)>
        Private Shared Function GetClassName(hWnd As IntPtr, lpClassName As StringBuilder, nMaxCount As Integer) As Integer
        End Function

        <DllImport("user32.dll", CharSet:=CharSet.Unicode)>
        Private Shared Function GetWindowText(hWnd As IntPtr, lpString As StringBuilder, nMaxCount As Integer) As Integer
        End Function

        <DllImport("user32.dll")>
        Private Shared Function IsWindowEnabled(hWnd As IntPtr) As Boolean
        End Function
    End Class
End Namespace
