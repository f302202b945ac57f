' Records statistics for left clicks on ribbon buttons inside the LorviLin add-in tab, found
' through accessibility objects. TrackLeftClick drops any object that is not under that tab, is
' disabled or has no name. Track then sends a metadata record of button name, Office UI culture
' name and default action under an action chosen by the host application.
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Stats.Tracking
Imports LorviLin.Common.Logging
Imports ManagedWinapi.Accessibility

Public Class NativeButtonTracker

    ''' <summary>
    ''' Read once when the type initializes, so later changes to the effective settings are not seen
    ''' here.
    ''' </summary>
    Private Shared ReadOnly LorvilinTabName As String = Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.LorviLinAddInTabName
    Const RibbonTab = "Ribbon Tab"

    Public Shared Sub TrackLeftClick(clickedObject As SystemAccessibleObject)
        ' The checks stop at the first failure, so later checks never see an object outside the
        ' tab.
        If Not IsLorviLinRibbonButton(clickedObject) OrElse
            Not IsButtonAvailable(clickedObject) OrElse
            Not HasName(clickedObject) Then
            Return
        End If

        Track(clickedObject)
        Log.Debug($"Click on native button: {clickedObject.Name}")
    End Sub

    Private Shared Function IsLorviLinRibbonButton(accessibleObject As SystemAccessibleObject) As Boolean
        ' The tab is accepted as either the grandparent or the great-grandparent of the clicked
        ' object. Null-conditional access yields Nothing when a parent is missing.
        Dim ancestor = accessibleObject?.Parent?.Parent
        Return IsLorviLinTab(ancestor) OrElse IsLorviLinTab(ancestor?.Parent)
    End Function

    Private Shared Function IsLorviLinTab(ancestor As SystemAccessibleObject) As Boolean
        Try
            ' A tab matches only when its accessible name equals the configured tab name and its
            ' value is the literal Ribbon Tab.
            Return ancestor?.Name = LorvilinTabName AndAlso
                   ancestor?.Value = RibbonTab
        Catch _
            e As _
                OutOfMemoryException      'Due to a bug in SystemAccessibleObject, OutOfMemoryException is raised in some cases.
            Return False
        End Try
    End Function

    Private Shared Function IsButtonAvailable(clickedObject As SystemAccessibleObject) As Boolean
        ' An object with the unavailable state flag, such as a disabled button, is not tracked.
        Return Not clickedObject.AccessibleState.HasFlag(WindowsAPI.Accessibility.AccessibleState.
                                                             STATE_SYSTEM_UNAVAILABLE)
    End Function

    Private Shared Function HasName(clickedObject As SystemAccessibleObject) As Boolean
        Return Not String.IsNullOrEmpty(clickedObject?.Name)
    End Function

    Private Shared Sub Track(nativeButton As SystemAccessibleObject)
        Dim action As LorviLinActions
        Dim languageSettings As Microsoft.Office.Core.LanguageSettings

        ' The host decides both the action and where the language settings come from. Any host
        ' other than Excel, Word or PowerPoint throws, even though the click already passed every
        ' filter.
        If Engine.IsExcel Then
            languageSettings = Engine.Excel.Application.LanguageSettings
            action = LorviLinActions.XLSNativeButtons
        ElseIf Engine.IsWord Then
            languageSettings = Engine.Word.Application.LanguageSettings
            action = LorviLinActions.WRDNativeButtons
        ElseIf Engine.IsPowerPoint Then
            languageSettings = Engine.PowerPoint.Application.LanguageSettings
            action = LorviLinActions.PPTNativeButtons
        Else
            Throw New NotSupportedException
        End If

        Dim metadata = New NativeButtonMetadata(nativeButton.Name, GetLanguageName(languageSettings), nativeButton.DefaultAction)
        StatsTracker.TrackSingleAction(action, metadata)
    End Sub

    Private Shared Function GetLanguageName(languageSettings As Microsoft.Office.Core.LanguageSettings) As String
        ' The UI language id is an LCID; for example, 1033 gives the culture name en-US. An id
        ' that CultureInfo does not know makes its constructor throw CultureNotFoundException.
        Dim msoLanguageId As Integer = languageSettings(Microsoft.Office.Core.MsoAppLanguageID.msoLanguageIDUI)
        Dim cultureInfo As New Globalization.CultureInfo(msoLanguageId)

        Return cultureInfo.Name
    End Function
End Class
Public Class NativeButtonMetadata
    Implements IMetadata

    Public Sub New(buttonName As String, officeDisplayLanguageName As String, defaultActionName As String)
        ' The fixed order is button name, UI culture name, default action.
        Metadata = {buttonName, officeDisplayLanguageName, defaultActionName}
    End Sub

    Public ReadOnly Property Metadata As String() Implements IMetadata.Metadata
End Class
