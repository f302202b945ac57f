' Reports progress for an action whose total is known up front, passing each step to the shared
' wait form. The constructor calls Initialize, which binds the updater to the wait form, so
' progress calls work right away. Callers either count with IncrementProgress or pass an explicit
' number to SetProgress.
Imports LorviLin.Common.Attributes

Namespace ExcelToolbox.Modeling.Prepare.PrepareWaitFormUpdater
<Serializable>
<UiSerialization()>
<SerializedInAttribute(Method.Direct)>
Friend Class ManualPrepareWaitFormUpdater
    Inherits PrepareWaitFormUpdaterBase
    Implements IManualPrepareWaitFormUpdater

    Public Shadows Sub Fail() Implements IManualPrepareWaitFormUpdater.Fail
        MyBase.Fail()
    End Sub

    Public Property MaxNumber As Long


    Dim _autoIncrement As Long

    Public Sub New(report As IPrepareReport, maxNumber As Long, prepareActionType As PrepareActionType)
        MyBase.New(report, prepareActionType)
        Me.MaxNumber = maxNumber
        Initialize()
    End Sub

    Public Sub IncrementProgress()
        _autoIncrement += 1
        SetProgress(_autoIncrement)
    End Sub

    Public Sub SetProgress(currentNumber As Long)
        PrepareWaitFormInstance.SetProgress(PrepareActionType, currentNumber, MaxNumber, Report, False)
    End Sub

    Public Sub ForceRefresh()
        ' Sends the last auto-incremented count again with the force flag set.
        PrepareWaitFormInstance.SetProgress(PrepareActionType, _autoIncrement, MaxNumber, Report, True)
    End Sub
End Class
End Namespace
