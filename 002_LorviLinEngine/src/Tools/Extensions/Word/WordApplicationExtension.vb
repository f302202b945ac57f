Option Explicit On
Option Strict On

Imports System.Runtime.CompilerServices
Imports LorviLin.Common

Namespace Tools.Extensions.Word
    Public Module WordApplicationExtension
        <Extension()>
        Public Function TryGetActiveWindow(app As Microsoft.Office.Interop.Word.Application) As Microsoft.Office.Interop.Word.Window
            ' Both ActiveWindow and the Caption read are inside the Try, so a failure returns
            ' Nothing and does not throw.
            Try
                Dim window = app.ActiveWindow
                ' Reading Caption touches the window, so an unusable window fails here instead of
                ' in the caller.
                Dim check = window.Caption
                Return window
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' not completely sure this is enought: see suggestion done in the remark section here http://msdn.microsoft.com/en-us/library/microsoft.office.interop.word.windows.aspx
        '''  "Some programming languages like C# can convert the automatic unused return value (though the actual returned value is a new ProtectedViewWindow object me think) into a property call that requires a running document, thus raising the exception you see."
        '''  "The safest usage would be something like this:
        '''  if (app.ActiveDocument &amp;&amp; app.ActiveDocument.ActiveWindow &amp;&amp; app.ActiveDocument.ActiveWindow.View.Type != Word.WdViewType.wdPrintPreview) { ...).
        ''' </summary>
        <Extension()>
        Public Function IsActiveDocumentProtected(application As Microsoft.Office.Interop.Word.Application) As Boolean
            ' Any exception is treated the same as having no protected view window, so the result
            ' is False.
            Try
                If application.ActiveProtectedViewWindow IsNot Nothing Then
                    Return True
                End If
            Catch
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Returns safely application.ActiveDocument or Nothing
        ''' </summary>
        <Extension()>
        Public Function ActiveDocumentOrNothing(application As Microsoft.Office.Interop.Word.Application) As Microsoft.Office.Interop.Word.Document
            ' ActiveDocument throws when no document is active. That case returns Nothing here.
            Try
                Return application.ActiveDocument
            Catch
            End Try
            Return Nothing
        End Function
    End Module
End Namespace
