' Connects to running PowerPoint instances through their windows. For each process with a main
' window, Connect enumerates child windows, looking first for class "paneClassDC" and then for
' "mdiClass". It then asks AccessibleObjectFromWindow for the native object model of the matching
' window and returns that DocumentWindow's Application. GetApplication expects exactly one
' reachable instance and reports its outcome through the ByRef result. GetCurrentSessionApps
' instead wraps every reachable instance as an IOfficeApplication for OfficeAppFinder.
Imports System.Runtime.InteropServices
Imports LorviLin.Common
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Processes
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeApplication
Imports LorviLin.Engine.Tools.WindowsAPI
Imports p = Microsoft.Office.Interop.PowerPoint

Namespace Tools
Friend Class PowerPointAppFinder

    Friend Shared Function GetApplication(ByRef res As ToolsPpt.GetApplicationResult) As p.Application

        Dim applications As New List(Of p.Application)

        Log.Info("Connect to PowerPoint APP: Loop on PowerPoint processes with a MainWindowHandle")
        Dim pptProcesses As List(Of Process) = OfficeProcesses.GetOfficeProcesses(OfficeAppType.PowerPoint, True, True).ToList()

        'work with splash screen
        If ManagedWindow.GetWindows(pptProcesses, "wndclass_desked_gsk").Any() Then
            ' If any process shows a window of this class, the search ends before any connection,
            ' and res keeps the value the caller passed in.
            Return Nothing
        End If

        For Each process As Process In pptProcesses

            'if modal windows, do not get application
            If ManagedWindow.HasModalWindows(process) Then
                Log.Info("Connect to PowerPoint APP: process discarded because it has a modal window")
                res = ToolsPpt.GetApplicationResult.ErrorModalWindows
                Return Nothing
            End If

            Log.Info("Connect to PowerPoint APP: launch connection")
            ' MainWindowHandle is narrowed to Integer with CInt to fit the Integer-based window
            ' declarations.
            Dim app As p.Application = Connect(CInt(process.MainWindowHandle))

            If app IsNot Nothing Then
                applications.Add(app)
            End If
        Next
        ' Outcomes are as follows: one connected application gives Ok. None connected while
        ' processes exist gives ProcessFoundButApplicationNotFound. No processes gives
        ' ErrorNotFound. Two or more gives ErrorMoreThanOneInstance, for example two windows that
        ' each connect.
        If applications.Count = 1 Then
            'success
            res = ToolsPpt.GetApplicationResult.Ok
            Return applications(0)
        ElseIf applications.Count = 0 Then
            'no application was found
            If pptProcesses.Any Then
                'a process was discarded
                res = ToolsPpt.GetApplicationResult.ProcessFoundButApplicationNotFound
            Else
                res = ToolsPpt.GetApplicationResult.ErrorNotFound
            End If
            Return Nothing
        Else
            res = ToolsPpt.GetApplicationResult.ErrorMoreThanOneInstance
            Return Nothing
        End If

    End Function

    <DllImport("Oleacc.dll", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> Private Shared Function AccessibleObjectFromWindow(ByVal hwnd As Integer, ByVal dwObjectID As Integer, ByVal riid As Byte(), ByRef ptr As p.DocumentWindow) As Integer
    End Function

    ''' <summary>
    ''' Any exception during connection becomes Nothing, so GetCurrentSessionAppsOfType drops this
    ''' process instead of failing the whole list.
    ''' </summary>
    Private Shared Function GetPowerPointApp(ByVal pptProcess As Process) As IOfficeApplication
        Try
            Dim app As p.Application = Connect(CInt(pptProcess.MainWindowHandle))
            If app Is Nothing Then Return Nothing
            Return New PptApplication(app)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Shared Function Connect(ByVal hwnd As Integer) As p.Application
        ' A zero handle means the process has no main window, and the method falls through to
        ' return Nothing.
        If hwnd <> 0 Then
            Dim hwndChild As Integer = 0
            Log.Info("Connect to PowerPoint APP: look for a 2007 or 2010 window")
            Dim cb As New OfficeAppFinder.EnumChildCallback(AddressOf EnumChildProc20072010)
            OfficeAppFinder.EnumChildWindows(hwnd, cb, hwndChild)

            ' The second class is searched only when the first search left hwndChild at 0.
            If hwndChild = 0 Then
                Log.Info("Connect to PowerPoint APP: look for a 2013 window")
                cb = New OfficeAppFinder.EnumChildCallback(AddressOf EnumChildProc2013)
                hwndChild = 0
                OfficeAppFinder.EnumChildWindows(hwnd, cb, hwndChild)
            End If
            If (hwndChild <> 0) Then
                Log.Info("Connect to PowerPoint APP: connection to window successful")
                Dim ipptS As p.DocumentWindow = Nothing
                Dim lRes As Integer = 0
                Try
                    ' If this call throws, lRes stays 0 and ipptS stays Nothing, so the
                    ' Application access below fails and is caught there.
                    lRes = AccessibleObjectFromWindow(hwndChild, _
                                                      OfficeAppFinder.OBJID_NATIVEOM, _
                                                      (OfficeAppFinder.IID_IDispatch.ToByteArray), _
                                                      ipptS)
                Catch ex As Exception
                    Log.[Error]("Failed to retrieve PowerPoint window from window handler")
                End Try

                ' A negative return value is a failing HRESULT; zero or more is treated as
                ' success.
                If lRes >= 0 Then
                    Log.Info("Connect to PowerPoint APP: pointer to application obtained")
                    Try
                        Return ipptS.Application
                    Catch ex As Exception
                        Log.[Error]("Connect to PowerPoint APP: failed to connect", ex)
                        Return Nothing
                    End Try
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Supplies the first class name that Connect searches for.
    ''' </summary>
    Private Shared Function EnumChildProc20072010(ByVal hwndChild As Integer, ByRef lParam As Integer) As Boolean
        Return OfficeAppFinder.EnumChildProc(hwndChild, lParam, "paneClassDC")
    End Function

    ''' <summary>
    ''' Supplies the fallback class name, searched only when the first one is not found.
    ''' </summary>
    Private Shared Function EnumChildProc2013(ByVal hwndChild As Integer, ByRef lParam As Integer) As Boolean
        Return OfficeAppFinder.EnumChildProc(hwndChild, lParam, "mdiClass")
    End Function

    Friend Shared Function GetCurrentSessionApps() As List(Of IOfficeApplication)
        ' Gives the shared finder this class's connection function, so each PowerPoint process
        ' maps to a wrapped application or is dropped.
        Return OfficeAppFinder.GetCurrentSessionAppsOfType(OfficeAppType.PowerPoint, AddressOf GetPowerPointApp)
    End Function

End Class
End Namespace
