' Creates an IAgendaOperation from an OperationTypes value and an IOperationContext.
Namespace PowerPoint.TOCV3.Operations
Public Interface IAgendaOperationFactory
    Function Create(type As OperationTypes, context As Refresh.IOperationContext) As IAgendaOperation
End Interface
End Namespace
