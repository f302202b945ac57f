Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Extensions.Word
Imports LorviLin.Engine.Tools.WindowsAPI.NativeAPI
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace ImportExcel
''' <summary>
''' Remembers whether a split ever succeeded and which Excel windows it moved, so ResetDisplay
''' maximizes only those windows and the host.
''' </summary>
Public Class SourceDisplayer

#Region "attributes"
    Private ReadOnly _window As ISourceFinderWindow
    Private _displayWasArranged As Boolean = False
    ''' <summary>
    ''' Each Excel handle is kept once. Entries are never removed, so ResetDisplay maximizes every
    ''' window arranged since construction.
    ''' </summary>
    Private ReadOnly _arrangedXlsWindows As New List(Of IntPtr)
#End Region

#Region "constructor"
    Public Sub New(window As ISourceFinderWindow)
        _window = window
    End Sub

#End Region


#Region "public methods"
    ''' <summary>
    ''' Split current screen by the two : one for the app host (powerpoint or word) on the left and on the right the excel app 
    ''' </summary>
    ''' <param name="source"></param>
    Public Sub SplitWindowBetweenSourceAppAndActiveForm(source As IImportSource)
        ' The workbook is activated first so that the Excel active window read below belongs to
        ' this source.
        source.Wb.Activate()
        Dim hwnd = GetCurrentProcessMainWindowHandle(_window.GetHandle).Handle
        Dim xlsHwnd = source.Application.GetActiveWindowHandler()

        ' A zero host handle means the host could not be resolved, so nothing is moved. A failed
        ' arrangement leaves _displayWasArranged as it was.
        If hwnd <> IntPtr.Zero AndAlso ArrangeDisplay(hwnd, xlsHwnd) Then
            ' The form is re-centred because its parent window has just been resized.
            _window.CenterToParentWindow()
            _displayWasArranged = True
            If Not _arrangedXlsWindows.Contains(xlsHwnd) Then
                _arrangedXlsWindows.Add(xlsHwnd)
            End If
        End If

        ' Host first, then Excel, so the Excel window ends up in front. This runs even when
        ' nothing was arranged.
        NativeAPI.TrySetForeGroundWindow(hwnd)
        NativeAPI.TrySetForeGroundWindow(xlsHwnd)
    End Sub
 
    ''' <summary>
    ''' Reset active form's original size if it was reseted in SplitWindowBetweenSourceAppAndActiveForm method and all excel windows
    ''' </summary>
    Public Sub ResetDisplay()
        ' The flag is never set back to False, so later calls maximize the same windows again.
        If _displayWasArranged Then
            For Each w In _arrangedXlsWindows
                MaximizeWindow(w)
            Next

            Dim hwnd = GetCurrentProcessMainWindowHandle(_window.GetHandle).Handle
            If hwnd <> IntPtr.Zero Then
                MaximizeWindow(hwnd)
            End If
        End If
    End Sub

    Private Shared Sub MaximizeWindow(windowPtr As IntPtr)
        ' The window is maximized first, then stretched over the working area of the screen it is
        ' on.
        WindowAction(windowPtr.ToInt32(), PlacementOptions.SW_SHOWMAXIMIZED)

        Dim windowScreen = Screen.FromHandle(windowPtr)
        Dim s = windowScreen.WorkingArea
        SetWindowPos(windowPtr.ToInt32(), -2, s.Left, s.Top, s.Right - s.Left, s.Bottom - s.Top, 4)
    End Sub

#End Region


#Region "private methods"
    ''' <summary>
    ''' Gets the Process/wind app at the origin of the view source.
    ''' </summary>
    ''' <param name="currentWinFormHandle">The handle of the Selector window (use by LorviLin) or the HWND...</param>
    ''' <returns>Returns a <see cref="IWin32Window"></see></returns>
    Private Shared Function GetCurrentProcessMainWindowHandle(currentWinFormHandle As IntPtr) As IWin32Window
        ' When the process main window is the form itself, the host window is looked up instead. A
        ' zero handle is the "unknown" result, and callers skip on it.
        Try
            Dim p As Process = Process.GetCurrentProcess()
            Dim lastActiveWindow = p.MainWindowHandle
            If lastActiveWindow = currentWinFormHandle Then
                ' True when PowerPoint and Word are both set or both unset. In either case the
                ' host cannot be chosen.
                If Not (Engine.PowerPoint Is Nothing) = Not (Engine.Word Is Nothing) Then
                    Log.Error("view source : don't know if calling from word or ppt")
                    Return New ManagedWindow(IntPtr.Zero)
                ElseIf Engine.PowerPoint IsNot Nothing Then
                    Return New ManagedWindow(CType(Engine.PowerPoint.Application.HWND, IntPtr))
                Else
                    ' From Office 2013 the handle comes from Word's active window. Older versions
                    ' go through the Office 2010 helper.
                    If OfficeVersionHelper.GetMajorVersionNumber >= Common.Enums.OfficeVersions.v2013 Then
                        Return New ManagedWindow(CType(Engine.Word.Application.ActiveWindow.BackwardCompatibleHwnd(), IntPtr))
                    Else
                        Return Engine.Word.GetOffice2010ManagedWindow(Nothing)
                    End If
                End If
            Else
                Return New ManagedWindow(lastActiveWindow)
            End If
        Catch ex As Exception
            ' Any failure becomes a zero handle, so the caller skips arranging instead of
            ' throwing.
            Log.Error("exception in view source", ex)
            Return New ManagedWindow(IntPtr.Zero)
        End Try
    End Function

    ''' <summary>
    ''' Arranges the position of the Excel window and the other application (PowerPoint/Word window), so that they don't overlap
    ''' The excel window will be displayed on the right screen
    ''' The powerpoint/word window will be displayed on the left screen
    ''' Help to simultaneously view the source and the active window 
    ''' </summary>
    Private Shared Function ArrangeDisplay(pptOrWordHwnd As IntPtr, xlsHwnd As IntPtr) As Boolean
        ' Returns True only when both windows share one screen. Windows on different screens
        ' already don't overlap and are left in place.
        Try
            ExpandIfMinimized(xlsHwnd)
            If Screen.FromHandle(xlsHwnd).DeviceName = Screen.FromHandle(pptOrWordHwnd).DeviceName Then
                Dim pptScreen = Screen.FromHandle(pptOrWordHwnd)
                Dim width = pptScreen.WorkingArea
                ' Example: a working area from 0 to 1920 gives middleScreen 960. The host then
                ' takes 0 to 960 and Excel takes 960 to 1920.
                Dim middleScreen As Integer = Math.Floor((width.Right - width.Left) / 2)

                SetWindowPos(pptOrWordHwnd, -2, width.Left, width.Top, width.Right - width.Left - middleScreen, width.Bottom - width.Top, 4)
                SetWindowPos(xlsHwnd, -2, width.Left + middleScreen, width.Top, width.Right - width.Left - middleScreen, width.Bottom - width.Top, 4)

                Return True
            End If
        Catch ex As Exception
            ' Errors are logged and reported as False, so ResetDisplay won't act for this call.
            Log.Error("The View Source Failed to arrange window with e the following ex", ex)
        End Try

        Return False
    End Function


#End Region

End Class
End Namespace
