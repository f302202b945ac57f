' Holds the settings that describe one library root: its display name, its path before expansion,
' and its path type.
Imports Newtonsoft.Json
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports System.ComponentModel
Imports LorviLin.Common.SharePoint

Namespace LibraryV2.LibraryRoots
Public Structure LibraryRootSettings

    Sub New(friendlyName As String, unexpandedPath As String, libraryType As PathType)
        Me.FriendlyName = friendlyName
        Me.UnexpandedPath = unexpandedPath
        Me.LibraryType = libraryType
    End Sub

    Public Property FriendlyName As String
    Public Property UnexpandedPath As String

    ''' <summary>
    ''' When the JSON has no LibraryType value, Populate makes Newtonsoft.Json assign the
    ''' DefaultValue, SharePoint. The custom converter handles the value's serialized form.
    ''' </summary>
    <JsonConverter(GetType(PathTypeJsonConverter))>
    <DefaultValue(PathType.SharePoint)>
    <JsonProperty(DefaultValueHandling:=DefaultValueHandling.Populate)>
    Public Property LibraryType As PathType

End Structure
End Namespace
