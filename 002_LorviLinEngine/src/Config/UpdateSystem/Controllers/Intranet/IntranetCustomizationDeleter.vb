' Deletes a customization's package file from the intranet repository folder given by the
' effective account settings, using the file name stored on the customization.
Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Common.FileIO
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.Interfaces

Namespace Config.UpdateSystem.Controllers.Intranet
    Friend Class IntranetCustomizationDeleter
        Implements ICustomizationDeleter

        Friend Sub Delete(customization As Customization) Implements ICustomizationDeleter.Delete
            Dim remoteFile = Path.Combine(AccountSettings.EffectiveSettings.EffectiveSettings.Instance.RepositoryPath, customization.FileName)
            FileDeleter.SaferDelete(remoteFile)
        End Sub
    End Class
End Namespace
