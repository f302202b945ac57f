' Holds the slide locker's shared constants and small helpers: the save-as prompt for the output
' path, the Office version check that gates locking, and logging with a fixed prefix.
Imports LorviLin.Common
Imports LorviLin.Common.Logging

Namespace PowerPoint.ShapeManipulation.Locker
    Public Class SlideLockerHelper
        Private Const LogInfoHeader As String = "[Slide Locker] "
        Private Const LockedSuffix As String = "_locked"
        Public Const OverlayShapeName As String = "LORVILIN_SLIDELOCKER_OVERLAY"
        Private Const OfficeVersion2016UnableToLock As String = "16.0.4266.1001"

        Public Shared Function AskUserForOutputFilePath(ByVal fileName As String) As String
            ' Save As file dialog
            Dim msoFileDialog = Engine.PowerPoint.Application.FileDialog(Microsoft.Office.Core.MsoFileDialogType.msoFileDialogSaveAs)
            ' Proposes the given name plus "_locked". A cancelled dialog returns an empty string,
            ' which SetLockedSlidesState treats as nothing to do; otherwise the first selected
            ' item is returned.
            msoFileDialog.InitialFileName = String.Format("{0}{1}", fileName, LockedSuffix)

            If Not msoFileDialog.Show Then
                Return String.Empty
            Else
                Return msoFileDialog.SelectedItems.Cast(Of Object).ElementAt(0)
            End If
        End Function

        Public Shared Function OfficeVersionAllowsLocking() As Boolean
            ' Locking needs a major version above 2013 and is refused for one specific detailed
            ' build, matched exactly as a string.
            Return Tools.OfficeVersionHelper.GetMajorVersionNumber > Tools.OfficeVersionHelper.OfficeVersion.V2013 AndAlso SystemInformation.OfficeVersionFinder.GetDetailedOfficeVersion <> OfficeVersion2016UnableToLock
        End Function

        Public Shared Sub LogInfo(ByVal message As String)
            Log.Info(LogInfoHeader & message)
        End Sub
    End Class
End Namespace
