Imports Ninject
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerBiV2.Module
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports LorviLin.Engine.PowerBiV2.View
Imports LorviLin.Stats.Tracking

Namespace PowerBiV2
    ''' <summary>
    ''' The Power BI ribbon buttons when the Edge WebView2 runtime is installed: the import window and
    ''' the update pane come from one container for the add-in's host, built on first use.
    ''' </summary>
    Public Class PowerBiV2Ribbon
        Implements IPowerBiRibbon

        Private Shared ReadOnly LazyInstance As New Lazy(Of PowerBiV2Ribbon)(Function() New PowerBiV2Ribbon())

        Public Shared ReadOnly Property Instance As PowerBiV2Ribbon
            Get
                Return LazyInstance.Value
            End Get
        End Property

        Private ReadOnly _kernel As IKernel = PowerBiModule.GetKernel()

        Private Sub New()
        End Sub

        Public Sub OpenImportWindow() Implements IPowerBiRibbon.OpenImportWindow
            Run(Sub() _kernel.Get(Of IUserEventService)().OpenImportWindow())
        End Sub

        Public Sub OpenUpdatePane() Implements IPowerBiRibbon.OpenUpdatePane
            Run(Sub() _kernel.Get(Of IUpdatePane)().ShowAndReload())
        End Sub

        Private Shared Sub Run(action As Action, <System.Runtime.CompilerServices.CallerMemberName> Optional callerName As String = "")
            Try
                If Engine.IsPowerPoint Then StatsTracker.TrackSingleAction(LorviLinActions.PPTPowerBIClickRibbon, PowerBiRuntimeMetadata.GetValue())
                Log.Debug($"{NameOf(PowerBiV2Ribbon)} {callerName}")
                action()
            Catch ex As Exception
                Engine.Instance.HandleException(ex, callerName, True, Nothing)
            End Try
        End Sub
    End Class
End Namespace
