' Stores a new license wrapper.
Namespace Tools.Licensing
Public Interface ILicenseStore
    Sub SaveLicense(newLicense As CryptoLicenseWrapper)
End Interface
End Namespace
