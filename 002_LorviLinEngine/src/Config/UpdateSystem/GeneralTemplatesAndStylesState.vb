' Holds, as one value, whether Excel themes, Word templates and PowerPoint table styles each have
' pending changes, plus the deleted backups; the constructor only copies its four arguments into
' settable properties.
Imports System.ServiceModel
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.PowerpointToolbox.Templates.TableLook

Namespace Config.UpdateSystem

    Friend Class GeneralTemplatesAndStylesState

        Public Sub New(hasPendingExcelThemesChanges As Boolean, hasPendingWordTemplatesChanges As Boolean, hasPendingPowerPointTableStylesChanges As Boolean, deletedBackups As IEnumerable(Of DeletedBackupInfo))
            Me.HasPendingExcelThemesChanges = hasPendingExcelThemesChanges
            Me.HasPendingWordTemplatesChanges = hasPendingWordTemplatesChanges
            Me.HasPendingPowerPointTableStylesChanges = hasPendingPowerPointTableStylesChanges
            ' The sequence is kept as passed in, so a deferred query would rerun on each
            ' enumeration.
            Me.DeletedBackups = deletedBackups
        End Sub

        Public Property HasPendingExcelThemesChanges As Boolean
        Public Property HasPendingWordTemplatesChanges As Boolean
        Public Property HasPendingPowerPointTableStylesChanges As Boolean
        Public Property DeletedBackups As IEnumerable(Of DeletedBackupInfo)

    End Class

End Namespace
