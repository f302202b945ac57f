' Looks through the running Office processes of the given application type. As soon as one of them
' has a modal window open, it throws an ErrorMessageException. The message names that process by
' its file description.
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Processes
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace Tools.OfficeWrapper.OfficeWindow
    Public Class WindowsManager
        Public Shared Sub ThrowIfDialogWindowIsOpen(applicationType As OfficeAppType)
            Dim listOffice = OfficeProcesses.GetOfficeProcesses(applicationType, True, True).ToList
            For Each offProcess As System.Diagnostics.Process In listOffice
                ' The first process with a modal window ends the check, so only that process is
                ' named in the message.
                If ManagedWindow.HasModalWindows(offProcess) Then
                    Dim message = String.Format(Messages.Instance.Excel.LastExportDestinationInEditionMode, offProcess.MainModule.FileVersionInfo.FileDescription)
                    Throw New ErrorMessageException(message)
                End If
            Next
        End Sub
    End Class
End Namespace
