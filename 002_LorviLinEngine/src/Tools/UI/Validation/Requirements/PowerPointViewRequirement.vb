' Requirement that is met while the active PowerPoint window shows one of the view types given at
' construction. Its failure callback does nothing, so any reaction is left to the caller.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.Tools.Extensions

Namespace Tools.UI.Validation.Requirements
Public Class PowerPointViewRequirement
    Implements IRequirement

    Private ReadOnly _application As MsPowerPoint.Application
    Private ReadOnly _expectedViews As IReadOnlyCollection(Of MsPowerPoint.PpViewType)

    Public Sub New(application As MsPowerPoint.Application, ParamArray expectedViews() As MsPowerPoint.PpViewType)
        _application = application
        _expectedViews = expectedViews
    End Sub

    Public Function IsMet() As Boolean Implements IRequirement.IsMet
        ' Reads the view through the ActualViewType extension on the active window. When no
        ' expected views were passed, the collection is empty and this is never met.
        Return _expectedViews.Contains(_application.ActiveWindow.ActualViewType())
    End Function

    Public Sub FailedCallback() Implements IRequirement.FailedCallback
    End Sub
End Class
End Namespace
