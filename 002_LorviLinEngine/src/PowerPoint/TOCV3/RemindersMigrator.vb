' Performs a one-time migration of the reminder layout shapes, skipped when the TOC item reports
' it as done. It deletes layout shapes not named after an active reminder script. It then writes
' each reminder's script text into its layout shape, with text variables upper-cased. Finally it
' stamps the current version into the TOC options and saves them.
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.TOCV3

    Public Class RemindersMigrator

        Private Property PresentationAsTocItem As IPresentationAsTocItem

        Public Sub New(presentationAsTocItem As IPresentationAsTocItem)
            Me.PresentationAsTocItem = presentationAsTocItem
        End Sub

        Public Sub MigrateRemindersIfNeeded(reminderShapes As Dictionary(Of String, ReminderShape))

            If PresentationAsTocItem.RemindersMigrationWasDone Then
                Return
            End If

            MigrateReminders(reminderShapes)

        End Sub

        Private Sub MigrateReminders(reminderShapes As Dictionary(Of String, ReminderShape))

            RemoveNonReminderShapesFromLayout()

            Dim activeReminderScripts = PresentationAsTocItem.tocOptions.ActiveReminders.ReminderScriptList

            For Each kvp In reminderShapes

                Dim shape = kvp.Value.GetLayoutShape
                ' Each key of reminderShapes selects the matching active script text for that
                ' shape.
                Dim scriptText = TextVariablesToUpperCase(activeReminderScripts(kvp.Key))

                shape.SetText(scriptText)
            Next

            SetRemindersMigrationVersion()

        End Sub

        Private Sub RemoveNonReminderShapesFromLayout()

            Dim activeReminderScriptKeys As List(Of String) =
                    PresentationAsTocItem.tocOptions.ActiveReminders.ReminderScriptList.Keys.ToList()

            ' A shape is kept only if it has a NAME tag whose value is an active script key. Every
            ' other shape the DAL returns is deleted, untagged shapes included.
            Dim nonReminderShapes As IEnumerable(Of Microsoft.Office.Interop.PowerPoint.Shape) =
                    ReminderShapesDAL.GetRemindersLayoutAllNonHiddenNorHidingShapes(PresentationAsTocItem.Pres) _
                    .Where(Function(s) _
                        Not (
                            s.Tags().HasTag("NAME") AndAlso
                            activeReminderScriptKeys.Contains(s.Tags()("NAME"))
                        )
                    )

            nonReminderShapes.ForEach(Sub(s) s.Delete())
        End Sub

        Private Shared Function TextVariablesToUpperCase(textToBeCorrected As String) As String

            Dim variablesText As List(Of String) = ReminderShape.GetAllTextVariables()
            Dim corrected As String = textToBeCorrected
            For Each textVariable As String In variablesText
                ' Case-insensitive replacement of all occurrences, starting at position 1, so a
                ' variable typed in any casing ends up in upper case.
                corrected = Replace(corrected, textVariable, textVariable.ToUpper, 1, -1, CompareMethod.Text)
            Next

            Return corrected
        End Function

        Private Sub SetRemindersMigrationVersion()
            ' Saving straight after setting the version persists the migration stamp together with
            ' the rest of the TOC options.
            PresentationAsTocItem.tocOptions.ActiveReminders.MigrationVersion = VersionHelper.GetCurrentVersion().ToString()
            PresentationAsTocItem.SaveOptions()
        End Sub
    End Class
End Namespace
