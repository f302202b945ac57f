Namespace Tools.OfficeWrapper.OfficeApplication
    ''' <summary>
    ''' The window and document events of Word, handed on as plain objects.
    ''' </summary>
    Partial Friend Class WordApplication
        Public Sub AddWindowActivateHandler(action As Action(Of Object, Object)) Implements IOfficeApplication.AddWindowActivateHandler
            AddHandler _appW.WindowActivate, Sub(doc, wn) action(doc, wn)
        End Sub

        Public Sub AddWindowDeactivateHandler(action As Action(Of Object, Object)) Implements IOfficeApplication.AddWindowDeactivateHandler
            AddHandler _appW.WindowDeactivate, Sub(doc, wn) action(doc, wn)
        End Sub

        Public Sub AddDocCloseHandler(action As Action(Of Object)) Implements IOfficeApplication.AddDocCloseHandler
            AddHandler _appW.DocumentBeforeClose, Sub(doc As Microsoft.Office.Interop.Word.Document, ByRef cancel As Boolean) action(doc)
        End Sub
    End Class
End Namespace
