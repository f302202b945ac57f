Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports Application = Microsoft.Office.Interop.PowerPoint.Application

Namespace PowerBiV2.Service.PowerPoint
    ''' <summary>
    ''' Makes what an action changes in the presentation one undo step.
    ''' </summary>
    Public Class UndoService
        Implements IUndoService

        Private ReadOnly _application As Application

        Public Sub New(application As Application)
            _application = application
        End Sub

        Public Sub WrapAction(action As Action) Implements IUndoService.WrapAction
            _application.StartNewUndoEntry()
            action()
        End Sub

        Public Function WrapAction(Of TReturn)(action As Func(Of TReturn)) As TReturn Implements IUndoService.WrapAction
            _application.StartNewUndoEntry()
            Return action()
        End Function
    End Class
End Namespace
