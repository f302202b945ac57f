' Role flags taken from licensing: admin or integrator, admin with preview or integrator, and
' integrator alone.
Namespace Tools.Licensing
Public Interface IOptionSystem
    ReadOnly Property IsAdminOrIntegrator As Boolean
    ReadOnly Property IsAdminWithPreviewOrIntegrator As Boolean
    ReadOnly Property IsIntegrator As Boolean
End Interface
End Namespace
