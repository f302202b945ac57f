Imports System.IO
Imports LorviLin.Engine.Tools.Extensions
Imports IO = System.IO

Namespace LibraryV2.Storage.DistantUnits
    ''' <summary>
    ''' Distant handler for filesystem-located distant unit
    ''' </summary>
    Friend Class FileSystemStorageUnit
        Inherits DistantStorageUnit

        ''' <summary>
        ''' New instance on file
        ''' </summary>
        ''' <param name="file"></param>
        ''' <remarks>File-located storage units are not in an already zipped document nor in zipped content containing one or several documents.</remarks>
        Public Sub New(file As FileInfo)
            ' The name drops the file extension. The date is the last write time in UTC.
            MyBase.New(New DistantStorageUnitExtractor(New WindowsFileDownloader(file)),
                       IO.Path.GetFileNameWithoutExtension(file.FullName),
                       file.ToStructuredPath(),
                       False,
                       file.LastWriteTimeUtc)
        End Sub

    End Class
End Namespace
