' Tracks pending template and style changes. There is one signal per kind of change (PowerPoint
' templates, default template, template order, table styles, Excel styles, Word templates) and an
' all-up-to-date signal. Pending flags cover each kind, with an overall pending flag. A further
' call dispatches an event when needed.
Namespace OfficeAddin.TemplatesAndStylesChange
    Public Interface ITemplatesAndStylesChangeHandler

        Sub SignalPowerPointTemplatesOutOfDate()
        Sub SignalPowerPointDefaultTemplateHasChanged()
        Sub SignalPowerPointTemplatesOrderHasChanged()
        Sub SignalPowerPointTableStylesOutOfDate()
        Sub SignalExcelStylesOutOfDate()
        Sub SignalWordTemplatesOutOfDate()
        Sub SignalAllIsUpToDate()

        Sub DispatchEventIfNeeded()

        ReadOnly Property HasPendingTemplatesAndStylesChanges As Boolean
        ReadOnly Property HasPendingPowerPointTemplatesChanges As Boolean
        ReadOnly Property HasPendingPowerPointTableStylesChanges As Boolean
        ReadOnly Property HasPendingPowerPointDefaultTemplateChanges As Boolean
        ReadOnly Property HasPendingPowerPointTemplatesOrderChanges As Boolean
        ReadOnly Property HasPendingExcelThemesChanges As Boolean
        ReadOnly Property HasPendingWordTemplatesChanges As Boolean

    End Interface
End Namespace
