Namespace Tools.Licensing
Public Interface ILicensingSystem
    ''' <summary>
    ''' saveOnlyIfValid defaults to False. Pass True when saving must depend on validity.
    ''' </summary>
    Function ActivateLorviLin(licenseCode As String, Optional saveOnlyIfValid As Boolean = False) As Boolean
    Sub DeactivateLorviLin()
End Interface
End Namespace
