''' <summary>
''' Fluent builder over a PowerpointEngineCheckList: the constructor passes activePresentation and
''' checkIfReadOnly (True unless given) to the list, each chained method switches on one more check
''' and returns the same builder, and Build returns that same list instance, so later chained calls
''' still change what Build returned.
''' </summary>
Public Class PowerPointEngineCheckerFactory
    Private ReadOnly _powerPointEngineCheckList As PowerpointEngineCheckList


    Public Sub New(ByVal activePresentation As Boolean, Optional ByVal checkIfReadOnly As Boolean = True)
        _powerPointEngineCheckList = New PowerpointEngineCheckList(activePresentation, checkIfReadOnly)
    End Sub

    Public Function FirstSlideExists() As PowerPointEngineCheckerFactory
        _powerPointEngineCheckList.CheckForNonEmptyPresentation = True
        Return Me
    End Function

    Public Function CheckForShape() As PowerPointEngineCheckerFactory
        _powerPointEngineCheckList.CheckForShape = True
        Return Me
    End Function

    Public Function Build() As Tools.IEngineCheckList
        Return _powerPointEngineCheckList
    End Function

End Class
