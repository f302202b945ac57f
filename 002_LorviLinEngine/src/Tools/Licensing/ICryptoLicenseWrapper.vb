' Default indexer that tells whether a licensing option is active, read as wrapper(option).
Namespace Tools.Licensing
Public Interface ICryptoLicenseWrapper
    Default ReadOnly Property IsOptionActive(licensingOption As LicensingOptions) As Boolean
End Interface
End Namespace
