Option Strict On
Option Explicit On

Imports LorviLin.Common.Extensions.IEnumerableExtensions
Imports LorviLin.Common.Language
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.Engine.LibraryV2.ContentSources
Imports LorviLin.Engine.LibraryV2.UI.Pane
Imports LorviLin.Engine.OfficeAddin

''' <summary>
''' Helper class to create ribbon buttons for Content sources
''' </summary>
Public Class ContentSourcesRibbon

    ''' <summary>
    ''' Prefix plus the shared counter gives ids such as "ContentSourceButton_1",
    ''' "ContentSourceButton_2", and so on.
    ''' </summary>
    Private Const ContentSourceIdPrefix = "ContentSourceButton_"

    Private ReadOnly _dynamicControls As List(Of RibbonControl)
    Private ReadOnly _onAction As String
    Private ReadOnly _getScreenTip As String
    Private ReadOnly _getSuperTip As String
    Private ReadOnly _getEnabled As String

    ''' <summary>
    ''' cache the Ids of the button to avoid text character
    ''' </summary>
    Private Shared ReadOnly ControlIdToName As New Dictionary(Of String, String)

    ''' <summary>
    ''' Dynamically generated id counter 
    ''' </summary>
    Private Shared _buttonIndex As Integer = 0

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="dynamicControls">List of ribbon control. The added button will be added to this list.</param>
    ''' <param name="onAction">Action called (activetab)</param>
    ''' <param name="getScreenTip">ScreenTip to be called</param>
    ''' <param name="getSuperTip">SuperTip to be called</param>
    Public Sub New(dynamicControls As List(Of RibbonControl), onAction As String, getScreenTip As String,
        getSuperTip As String, getEnabled As String)
        _dynamicControls = dynamicControls
        _onAction = onAction
        _getScreenTip = getScreenTip
        _getSuperTip = getSuperTip
        _getEnabled = getEnabled
    End Sub

    Public Sub AddButtons(ribbonDocument As XDocument)
        ' First throws if no element has id "CustomGroup". The ?. skips elements that have no
        ' id attribute.
        Dim customGroup As XElement = ribbonDocument.Descendants.First(Function(item) item.Attribute("id")?.Value = "CustomGroup")

        'Creates one button per content sources from Content Sources Provider
        ContentSourceProvider.GetContentSourcesVisibleInRibbon.ForEach(
            Sub(cs) AddContentSourceButton(customGroup, cs)
        )
    End Sub

    Private Sub AddContentSourceButton(group As XElement, contentSource As ContentSource)
        Dim icon = If(contentSource.ContentType = ContentType.CV, "CV.Large",
            "TOMBSTONE.Large")
        Dim id = NewControlId()
        ' The map is shared by all instances and never cleared. Add throws on a duplicate key,
        ' so ids must stay unique for the life of the process, which the ever-growing counter
        ' provides.
        ControlIdToName.Add(id, contentSource.FriendlyName)
        ' The name is escaped because it is interpolated into an XML attribute, where a raw &
        ' or " would make Parse fail. The map keeps the unescaped name for tab lookup and
        ' tooltips.
        Dim label = System.Security.SecurityElement.Escape(contentSource.FriendlyName)
        Dim template =
                $"<button id=""{id}"" image=""{icon}"" size=""large"" onAction=""{_onAction}"" getEnabled=""{_getEnabled}"" getScreentip =""{_getScreenTip}"" getSupertip=""{_getSuperTip}"" label=""{label}"" getVisible=""LicenseIncludesDynamicLibraries"" />"
        Dim content = XElement.Parse(template)
        group.Add(content)
        ' Records the new id in the caller's list of dynamic controls.
        _dynamicControls.Add(New RibbonControl(id))
    End Sub

    Private Shared Function NewControlId() As String
        _buttonIndex = _buttonIndex + 1
        Return $"{ContentSourceIdPrefix}{_buttonIndex}"
    End Function

    Public Shared Sub FocusTab(controlId As String)
        ' The indexer throws for any id that AddContentSourceButton did not create.
        Dim name = ControlIdToName(controlId)
        LibraryV2PaneHostForm.FocusOnContentSourceTab(name)
    End Sub

    Public Shared Function GetContentSourceScreenTip(controlId As String) As String
        ' The library's friendly name fills the placeholder in the message format.
        Return String.Format(Messages.PowerPoint.ContentSource.RibbonButtonScreenTip, ControlIdToName(controlId))
    End Function

    Public Shared Function GetContentSourceSuperTip(controlId As String) As String
        Return String.Format(Messages.PowerPoint.ContentSource.RibbonButtonSuperTip, ControlIdToName(controlId))
    End Function

End Class
