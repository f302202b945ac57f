Imports System.IO.Compression
Imports LorviLin.Common.Attributes

Namespace Config
''' <summary>
''' Represents a group of ppt styles in a customization which are represented as template Files
''' . This structure is used for easy serialization/deserialization on disk and on network
''' </summary>
<Serializable>
<SerializedIn("Content of .LorviLin files (legacy)", Method.XmlSerializer, "")>
<SerializedIn("Content of .LorviLin files (4.2.3.0 onwards)", Method.ZipArchive, "")>
Public Class CustomizationPartPptStyles
    Inherits UpdateSystem.CustomizationPart

#Region "Constructors"

    ''' <summary>
    ''' Passing True to Obsolete turns any call from code into a compile error. Only XML
    ''' serialization is meant to create instances this way.
    ''' </summary>
    <Obsolete("For XML Serialization Only", True)>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Create a part representing the ppt styles of a customization from a config path
    ''' </summary>
    Public Sub New(configPath As String)
        ' All reading of the config path is done by the base class.
        MyBase.New(configPath)
    End Sub

#End Region

    ''' <summary>
    ''' Packing adds nothing beyond the base part.
    ''' </summary>
    Public Overrides Sub Pack(archive As ZipArchive)
        MyBase.Pack(archive)
    End Sub

    ''' <summary>
    ''' Installation adds nothing beyond the base part.
    ''' </summary>
    Public Overrides Sub Install(partialCustomizationFolderName As String)
        MyBase.Install(partialCustomizationFolderName)
    End Sub
End Class
End Namespace
