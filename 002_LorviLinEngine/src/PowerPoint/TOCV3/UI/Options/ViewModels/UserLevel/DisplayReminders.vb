' Lets the user show or hide reminders on slides and stores the choice in the user presentation
' options. The option is offered only when the current TOC shapes include at least one reminder
' shape.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.UserLevel
    Friend Class DisplayReminders
        Inherits UserTocOptionViewModelBase

        Public Overrides ReadOnly Property IsAvailable As Boolean
            Get
                Dim reminderShapes As Dictionary(Of String, ReminderShape) = TocController.CurrentTocShapes.ReminderShapes
                ' An empty reminder dictionary makes the option unavailable, and the tooltip then
                ' switches to the disabled-for-template message.
                Return reminderShapes.Any()
            End Get
        End Property

        Public Overrides ReadOnly Property ToolTip As String
            Get
                If IsAvailable Then
                    Return LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplayRemindersInSlides
                Else
                    Return LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.OptionDisabledForThisTemplate
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property Description As String = LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplayReminders
        Public Sub New(updateCommand As ValueUpdateCommands.IValueUpdateCommand(Of Boolean), tocController As PowerpointToolbox.TOCV3.TocController)
            MyBase.New(updateCommand, tocController)
        End Sub

        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.UserPresentationOptions.DisplayRemindersOnSlides
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            TocOptions.UserPresentationOptions.DisplayRemindersOnSlides = newValue
            ' Only turning the option off deletes existing reminders. Turning it on just sets the
            ' flag and relies on the refresh that follows.
            If Not newValue Then
                TocController.DeleteAllReminders()
            End If
            ' The flag and any deletion happen before the refresh, so the refresh runs with the
            ' new setting.
            TocController.RefreshToc(False, True, True, False)
        End Sub
    End Class
End Namespace
