' States of the breadcrumb feature: not configured, active or disabled.
Namespace PowerpointToolbox.TOCV3.Breadcrumb
Public Enum BreadcrumbStates
    NotConfigured
    Active
    Disabled
End Enum

End Namespace
