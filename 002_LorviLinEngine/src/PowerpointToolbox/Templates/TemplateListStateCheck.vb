' Holds precondition checks for template operations. The Assert methods throw an
' ErrorMessageException with a localized message when the templates folder or a template file is
' missing. They also throw when the count of PowerPoint processes started from this install is not
' exactly one. The DisplayErrorWindowIf methods show an ErrorWindow and return True when an
' operation must be refused. They return False without showing anything when it may go ahead, so
' callers branch on the result.
Imports System.IO
Imports LorviLin.Common.Language
Imports LorviLin.Common.Processes
Imports LorviLin.Engine.Tools.Exceptions
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.Templates

    Public Class TemplateListStateCheck

        Public Shared Sub AssertTemplatesFolderExists()
            Dim templateListDirInfo = TemplateListHelper.GetTemplatesFolder
            If templateListDirInfo Is Nothing Then
                ' Logged as Fatal before throwing; the thrown exception carries the user-facing
                ' localized text.
                Common.Logging.Log.Fatal("Installation corrupted, template file missing")
                Throw New Common.Exceptions.ErrorMessageException(Messages.Instance.Common.LorviLinCustomizationCorrupted)
            End If
        End Sub

        Public Shared Sub AssertTemplateFileExists(t As Template)
            If Not File.Exists(t.TemplatePath) Then
                Common.Logging.Log.Fatal("Installation corrupted, template file missing")
                Throw New Common.Exceptions.ErrorMessageException(Messages.Instance.Common.LorviLinCustomizationCorrupted)
            End If
        End Sub

        Public Shared Sub AssertSingleRunningPowerPointInstance()
            ' Throws whenever the count differs from 1: a count of 2 fails, and so does a count of
            ' 0.
            If Not IsOnlyOneInstanceOfPowerPointRunning() Then Throw New Common.Exceptions.ErrorMessageException(Messages.PowerPoint.PptSeveralInstanceDetected)
        End Sub

        Private Shared Function IsOnlyOneInstanceOfPowerPointRunning() As Boolean
            ' Counts only PowerPoint processes started from the current install, so PowerPoint
            ' instances from other installs are not included.
            Return OfficeProcesses.CountLorviLinAppsStartedFromCurrentInstall(Common.Enums.OfficeAppType.PowerPoint) = 1
        End Function

#Region " Display windows "
        Public Shared Function DisplayErrorWindowIfPotxIsOpen(potxPath As String, Optional details As String = Nothing) As Boolean
            ' Checks the presentations open in the engine's PowerPoint application for the given
            ' .potx path.
            If Engine.PowerPoint.Application.Presentations.IsOpen(potxPath) Then
                Dim title = Messages.PowerPoint.TemplateManager.TemplateAlreadyBeingEdited
                DisplayErrorWindow(title, details)
                Return True
            End If
            Return False
        End Function

        Public Shared Function DisplayErrorWindowIfTemplateNameAlreadyExists(name As String) As Boolean
            ' Checks every template in AllTemplates by exact ShortName equality and stops at the
            ' first match.
            Dim existingTemplates = TemplateList.GetInstance(True).AllTemplates
            If existingTemplates.Any(Function(t) t.ShortName = name) Then
                DisplayErrorWindow(Messages.PowerPoint.TemplateManager.TemplateNameAlreadyExists, "")
                Return True
            End If
            Return False
        End Function

        Public Shared Function DisplayErrorWindowIfNameIsTooLong(shortName As String) As Boolean
            If Not Tools.CommonTools.Libraries.IsItemNameLengthValid(shortName) Then
                DisplayErrorWindow(Messages.Instance.Common.NameCantExceed50Chars, "")
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Every refusal dialog goes through this helper, so all three checks show the same
        ''' ErrorWindow type through SaferShowDialogWithOwner.
        ''' </summary>
        Private Shared Sub DisplayErrorWindow(title As String, Optional details As String = "")
            Tools.Extensions.WindowExtensions.SaferShowDialogWithOwner(
                New Tools.LorviLinTheme.Windows.Error.ErrorWindow(title, details))
        End Sub
#End Region
    End Class

End Namespace
