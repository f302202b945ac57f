' Builds the path of the XML file that holds shortcuts for one Office host. The file name is
' chosen from the application, and the folder is either the default shortcuts folder in the config
' or the user's LorviLin folder.
Imports LorviLin.Common.Config

Namespace Tools.ShortCuts
    Public Class SerializedShortcutsLocator : Implements ISerializedShortcutsLocator
        Public Function GetSerializationLocation(
            category As SupportedApplications,
            useDefaultLocationInConfigFolder As Boolean
        ) As String Implements ISerializedShortcutsLocator.GetSerializationLocation
            Dim filename As String
            Select Case category
                Case SupportedApplications.Excel
                    filename = "ShortcutsExcel.xml"
                Case SupportedApplications.PowerPoint
                    filename = "ShortcutsPowerPoint.xml"
                Case SupportedApplications.Word
                    filename = "ShortcutsWord.xml"
                Case Else
                    ' Any other application value throws InvalidEnumArgumentException, so no path
                    ' is produced for unsupported hosts.
                    Throw New ComponentModel.InvalidEnumArgumentException(NameOf(filename))
            End Select

            Dim location As String = If(useDefaultLocationInConfigFolder,
                                        FileSystem.ConfigDefaultShortcuts(True),
                                        FileSystem.LorviLinUserFolder.FullName)

            Return IO.Path.Combine(location, filename)
        End Function
    End Class
End Namespace
