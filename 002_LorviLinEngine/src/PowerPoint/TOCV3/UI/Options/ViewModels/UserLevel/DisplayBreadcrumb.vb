' Turns breadcrumbs on or off for the current presentation. The state is not kept in options: it
' is read from the current TOC shapes' breadcrumb state. It is changed by retyping the breadcrumb
' storage layout between the Breadcrumb and DisabledBreadcrumb template types, after which the
' controller is asked to update breadcrumbs. The option is available unless the breadcrumb is
' NotConfigured.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.UserLevel
    Friend Class DisplayBreadcrumb
        Inherits UserTocOptionViewModelBase

        Public Sub New(updateCommand As ValueUpdateCommands.IValueUpdateCommand(Of Boolean), tocController As PowerpointToolbox.TOCV3.TocController)
            MyBase.New(updateCommand, tocController)
        End Sub
        Public Overrides ReadOnly Property ToolTip As String
            Get
                ' The tooltip follows availability: the normal text when a breadcrumb is
                ' configured, and the disabled-for-template text otherwise.
                If IsAvailable Then
                    Return LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplayBreadcrumbsInSlides
                Else
                    Return LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.OptionDisabledForThisTemplate
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property Description As String = LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplayBreadcrumbs
        Public Overrides ReadOnly Property IsAvailable As Boolean
            Get
                ' Any state other than NotConfigured counts as available, so a breadcrumb that is
                ' configured but not active can still be switched on.
                Return TocController.CurrentTocShapes.BreadcrumbState <> PowerpointToolbox.TOCV3.Breadcrumb.BreadcrumbStates.NotConfigured
            End Get
        End Property
        Protected Overrides Function InnerGetValue() As Boolean
            ' Only Active reads as True; NotConfigured and every other state read as False.
            Return TocController.CurrentTocShapes.BreadcrumbState = PowerpointToolbox.TOCV3.Breadcrumb.BreadcrumbStates.Active
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            Dim presentationTocContent = TocController.Toc
            Dim agendaLayoutHelper = New TocLayoutHelper(presentationTocContent)
            ' Enabling finds the layout currently typed DisabledBreadcrumb and retypes it as
            ' Breadcrumb, and disabling does the reverse. The layout's type therefore is the
            ' stored on or off state, and each direction is tracked as its own action.
            If newValue Then
                Dim breadcrumbLayout As Global.Microsoft.Office.Interop.PowerPoint.CustomLayout = agendaLayoutHelper.GetStorageLayout(PowerpointToolbox.TOCV3.TocTemplateShape.TemplateUseType.DisabledBreadcrumb, True)
                PowerpointToolbox.TOCV3.TocLayoutHelper.ChangeType(breadcrumbLayout, PowerpointToolbox.TOCV3.TocTemplateShape.TemplateUseType.Breadcrumb)
                LorviLin.Stats.Tracking.StatsTracker.TrackSingleAction(LorviLin.Stats.Tracking.LorviLinActions.PPTTOCEnableBreadcrumbs)

            Else
                Dim breadcrumbLayout As Global.Microsoft.Office.Interop.PowerPoint.CustomLayout = agendaLayoutHelper.GetStorageLayout(PowerpointToolbox.TOCV3.TocTemplateShape.TemplateUseType.Breadcrumb, True)
                PowerpointToolbox.TOCV3.TocLayoutHelper.ChangeType(breadcrumbLayout, PowerpointToolbox.TOCV3.TocTemplateShape.TemplateUseType.DisabledBreadcrumb)
                LorviLin.Stats.Tracking.StatsTracker.TrackSingleAction(LorviLin.Stats.Tracking.LorviLinActions.PPTTOCHideBreadcrumbs)
            End If

            ' Runs after the retype so the slides are updated against the layout's new type.
            TocController.UpdateBreadcrumb()
        End Sub
    End Class
End Namespace
