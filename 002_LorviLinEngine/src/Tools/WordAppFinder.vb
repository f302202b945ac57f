' Finds running Word instances and wraps each as an IOfficeApplication through
' OfficeAppFinder.GetCurrentSessionAppsOfType. For each process, GetWordApp takes the main window,
' finds a child window matched against "_WwG", and asks Oleacc's AccessibleObjectFromWindow for
' the Word window object, whose Application property gives the automation object. GetWordApp turns
' any failure along this path into Nothing.
Imports LorviLin.Common.Logging
Imports LorviLin.Common
Imports LorviLin.Engine.Tools.OfficeWrapper
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeApplication

Namespace Tools

Friend Class WordAppFinder

    Private Declare Function AccessibleObjectFromWindow Lib "Oleacc.dll" _
        (ByVal hwnd As Integer, ByVal dwObjectID As Integer, ByVal riid As Byte(), ByRef ptr As Microsoft.Office.Interop.Word.Window) _
        As Integer

    Private Shared Function GetWordApp(wordProcess As Process) As OfficeApplication.IOfficeApplication
        Try
            Dim app = Connect(wordProcess.MainWindowHandle)
            If app Is Nothing Then Return Nothing
            Return New WordApplication(app)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function Connect(hwnd As Integer) As Microsoft.Office.Interop.Word.Application
        ' A process without a main window gives handle 0, so there is nothing to search.
        If hwnd = 0 Then
            Return Nothing
        End If
        Dim winword As Microsoft.Office.Interop.Word.Window = Nothing
        Dim hwndchild = GetChildWindow(hwnd)
        If hwndchild = 0 Then
            Return Nothing
        End If

        Dim rc As Integer

        Try
            ' The Word window object comes back through the ByRef argument. An
            ' InvalidCastException from marshalling it is logged and gives Nothing.
            rc = AccessibleObjectFromWindow(hwndchild, -16, OfficeAppFinder.IID_IDispatch.ToByteArray(), winword)

        Catch e As InvalidCastException
            Log.Error("Connect to Word App: failed to connect", e)
            Return Nothing
        End Try

        If rc < 0 Then

            Return Nothing
        End If
        Try
            Return winword.Application
        Catch ex As Exception
            Log.Error("Connect to Word App: failed to connect", ex)
            Return Nothing
        End Try
    End Function

    Private Shared Function GetChildWindow(ByVal hwnd As Integer) As Integer
        Dim hwndChild As Integer = 0
        ' hwndChild is passed by reference for the callback to fill. If it stays 0, Connect
        ' returns Nothing.
        OfficeAppFinder.EnumChildWindows(hwnd, AddressOf EnumChildProc, hwndChild)
        Return hwndChild
    End Function

    Private Shared Function EnumChildProc(ByVal hwndChild As Integer, ByRef lParam As Integer) As Boolean
        Return OfficeAppFinder.EnumChildProc(hwndChild, lParam, "_WwG")
    End Function

    Friend Shared Function GetCurrentSessionApps() As List(Of OfficeApplication.IOfficeApplication)
        Return OfficeAppFinder.GetCurrentSessionAppsOfType(Enums.OfficeAppType.Word, AddressOf GetWordApp)
    End Function

End Class

End Namespace
