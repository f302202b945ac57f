' General requirement built from two delegates. IsMet runs the supplied check and FailedCallback
' runs the supplied action, both freshly on every call, so no result is cached.
Namespace Tools.UI.Validation.Requirements
Friend Class Requirement
    Implements IRequirement

    Private ReadOnly _failedCallback As Action
    Private ReadOnly _isMetFunction As Func(Of Boolean)

    Public Sub New(isMetFunction As Func(Of Boolean), failedCallback As Action)
        _isMetFunction = isMetFunction
        _failedCallback = failedCallback
    End Sub

    Public Function IsMet() As Boolean Implements IRequirement.IsMet
        Return _isMetFunction.Invoke()
    End Function

    Public Sub FailedCallback() Implements IRequirement.FailedCallback
        _failedCallback.Invoke()
    End Sub
End Class
End Namespace
