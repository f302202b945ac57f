' Gathers the Office application instances of the current session. GetCurrentSessionOfficeApps
' concatenates the Excel, PowerPoint and Word finders in that order. Each finder calls
' GetCurrentSessionAppsOfType with its own connection function. The file also declares the Win32
' calls and the child-window callback that the per-application finders use to find a window by
' class name before reaching its object model.
Imports System.Runtime.InteropServices
Imports System.Text
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Processes
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeApplication

Namespace Tools
Friend Class OfficeAppFinder

    ''' <summary>
    ''' Passed with IID_IDispatch as the object id and interface to AccessibleObjectFromWindow in
    ''' the PowerPoint finder.
    ''' </summary>
    Friend Const OBJID_NATIVEOM As Integer = -16
    Friend Shared IID_IDispatch As New Guid("{00020400-0000-0000-C000-000000000046}")

    ''' <summary>
    ''' lParam is ByRef, so a callback can write the matching handle back into the caller's variable
    ''' through EnumChildWindows.
    ''' </summary>
    Friend Delegate Function EnumChildCallback(ByVal hwnd As Integer, ByRef lParam As Integer) As Boolean

    <DllImport("User32.dll", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> Friend Shared Function EnumChildWindows(ByVal hWndParent As Integer, ByVal lpEnumFunc As EnumChildCallback, ByRef lParam As Integer) As Boolean
    End Function

    <DllImport("User32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> Private Shared Function GetClassName(ByVal hWnd As Integer, ByVal lpClassName As StringBuilder, ByVal nMaxCount As Integer) As Integer
    End Function

    ''' <summary>
    ''' Names are sorted alphabetically across all applications, and names that appear more than
    ''' once are kept.
    ''' </summary>
    Friend Shared Function GetAllOfficeDocumentNames() As List(Of String)
        Return _
            GetCurrentSessionOfficeApps().SelectMany(Function(a) a.GetDocuments()).OrderBy(Function(d) d.Name).[Select](
                Function(d) d.Name).ToList()
    End Function

    Friend Shared Function GetCurrentSessionAppsOfType(ByVal appType As OfficeAppType, ByVal getApp As Func(Of Process, IOfficeApplication)) As List(Of IOfficeApplication)
        ' getApp returns Nothing for a process it cannot reach, and that process is dropped; for
        ' example, three processes with one failed connection yield two applications.
        Return _
            OfficeProcesses.GetOfficeProcesses(appType, False, True).ToList().[Select](Function(p) getApp(p)).Where(Function(a) a IsNot Nothing).ToList()
    End Function

    Friend Shared Function GetCurrentSessionOfficeApps() As List(Of IOfficeApplication)
        Return _
        ExcelAppFinder.GetCurrentSessionApps().Concat(PowerPointAppFinder.GetCurrentSessionApps()).Concat(
            WordAppFinder.GetCurrentSessionApps()).ToList()
    End Function

    ''' <summary>
    ''' Takes the wanted class name as an extra argument; per-version wrappers with the
    ''' EnumChildCallback signature supply that name.
    ''' </summary>
    Friend Shared Function EnumChildProc(ByVal hwndChild As Integer, ByRef lParam As Integer, ByVal officeClassName As String) As Boolean
        'Characters to be returned in "Name" parameter  
        Dim lpClassName As New StringBuilder(128)
        '-Get the name of the child its handler was passed  
        GetClassName(hwndChild, lpClassName, 128)
        ' The class name is read into a 128-character buffer and compared exactly and
        ' case-sensitively.
        If lpClassName.ToString() = officeClassName Then
            ' The first match wins, and enumeration stops; if nothing matches, lParam keeps the
            ' caller's initial value.
            lParam = hwndChild
            'Return False to stop the enumeration after  
            '-finding the object we are looking for  
            Return False
        Else
            'Return True to continue enumeration if  
            '-it did not find the string in question  
            Return True
        End If
    End Function

End Class
End Namespace
