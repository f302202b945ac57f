Namespace Tools.OfficeWrapper.OfficeApplication
    ''' <summary>
    ''' The window and document events of PowerPoint, handed on as plain objects.
    ''' </summary>
    Partial Friend Class PptApplication
        Public Sub AddWindowActivateHandler(action As Action(Of Object, Object)) Implements IOfficeApplication.AddWindowActivateHandler
            AddHandler _appP.WindowActivate, Sub(pres, wn) action(pres, wn)
        End Sub

        Public Sub AddWindowDeactivateHandler(action As Action(Of Object, Object)) Implements IOfficeApplication.AddWindowDeactivateHandler
            AddHandler _appP.WindowDeactivate, Sub(pres, wn) action(pres, wn)
        End Sub

        Public Sub AddDocCloseHandler(action As Action(Of Object)) Implements IOfficeApplication.AddDocCloseHandler
            AddHandler _appP.PresentationClose, Sub(pres) action(pres)
        End Sub
    End Class
End Namespace
