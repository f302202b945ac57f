' Holds the report and action type shared by the wait form updaters and binds them to the wait
' form instance. Initialize must run before Fail or any progress call, because it sets
' PrepareWaitFormInstance. Fail notifies the form only the first time, so repeated failures of one
' action mark it once.
Imports LorviLin.Common.Attributes

Namespace ExcelToolbox.Modeling.Prepare.PrepareWaitFormUpdater
<Serializable>
<UiSerialization()>
<SerializedInAttribute(Method.Direct)>
Friend Class PrepareWaitFormUpdaterBase
    Protected ReadOnly Report As IPrepareReport
    Protected ReadOnly PrepareActionType As PrepareActionType
    Protected PrepareWaitFormInstance As PrepareWaitForm
    Dim _hasAlreadyFailed As Boolean

    Protected Sub New(report As IPrepareReport, prepareActionType As PrepareActionType)
        Me.Report = report
        Me.PrepareActionType = prepareActionType
    End Sub

    Public Sub Fail()
        If Not _hasAlreadyFailed Then
            PrepareWaitFormInstance.FailAction(PrepareActionType, False)
        End If
        _hasAlreadyFailed = True
    End Sub

    Public Sub Initialize()
        PrepareWaitFormInstance = PrepareWaitForm.GetInstance
        PrepareWaitFormInstance.Initialize(PrepareActionType, Report)
    End Sub
End Class
End Namespace
