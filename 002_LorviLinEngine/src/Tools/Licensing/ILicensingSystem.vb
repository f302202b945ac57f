Namespace Tools.Licensing
Public Interface ILicensingSystem
    ''' <summary>
    ''' saveOnlyIfValid defaults to False. Pass True when saving must depend on validity.
    ''' </summary>
    Function ActivateLorviLin(licenseCode As String, Optional saveOnlyIfValid As Boolean = False) As Boolean
    Sub DeactivateLorviLin()
    ''' <summary>
    ''' True only when a licence is stored and its status is Valid.
    ''' </summary>
    Default ReadOnly Property IsActivatedWithValidLicense(forceLoadFromRegistry As Boolean) As Boolean
End Interface
End Namespace
