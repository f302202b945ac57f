' Reads a Word window's Hwnd through late binding. It returns 0 when the Office major version is
' v2010, or when the access fails, in which case the failure is logged.
Option Explicit On
Option Strict Off

Imports System.Runtime.CompilerServices
Imports System.Runtime.ExceptionServices
Imports LorviLin.Common.Logging

Namespace Tools.Extensions.Word
    Friend Module WordWindowExtensions
        <Extension()>
        <HandleProcessCorruptedStateExceptions()>
        Public Function BackwardCompatibleHwnd(window As Microsoft.Office.Interop.Word.Window) As Integer
            Try
                If OfficeVersionHelper.GetMajorVersionNumber = Common.Enums.OfficeVersions.v2010 Then
                    Return 0
                End If
                ' Assigning to Object with Option Strict Off resolves Hwnd at run time instead of
                ' through the interop type.
                Dim application As Object = window
                Dim hwnd = application.Hwnd
                Return DirectCast(hwnd, Integer)
            Catch ex As Exception
                Log.Error("Could not access Hwnd", ex)
                Return 0
            End Try
        End Function
    End Module

End Namespace
