' Measures one clean run. Start begins the stopwatch and records the workbook size, and later
' reads of TimeSpent and NewSize format the elapsed time and re-read the file size.
Imports LorviLin.Common.Language

Namespace Excel.Modeling.Clean.Data

    Public Class FinalReport


        Private ReadOnly _timer As New Stopwatch()
        Private _cleanWorkbookName As String

        Public ReadOnly Property TimeSpent As String

            Get
                ' Reading stops the stopwatch, so time after the first read is not counted; 75
                ' seconds gives 1m15s and 0.4 seconds gives 1s.
                _timer.Stop()
                Dim ts = _timer.Elapsed
                Return String.Format(Messages.Instance.Excel.Modeling.Clean.FinalReport.TimeSpent,
                                     If(ts.Minutes > 0,
                                        $"{ts.Minutes}m{ts.Seconds}s",
                                        $"{Math.Max(1, ts.Seconds)}s"))
            End Get

        End Property


        Public ReadOnly Property NewSize As UInteger?

            Get

                Return TryGetFileSize(_cleanWorkbookName)

            End Get

        End Property

        Public Property OldSize As UInteger?


        Public Sub Start(cleanWorkbookName As String)

            _timer.Start()
            _cleanWorkbookName = cleanWorkbookName
            OldSize = TryGetFileSize(_cleanWorkbookName)

        End Sub

        Private Shared Function TryGetFileSize(path As String) As UInteger?

            Try
                Return GetFileSizeInKb(path)
            Catch
                ' Any failure, such as a missing file, yields Nothing.
                Return Nothing
            End Try

        End Function

        Private Shared Function GetFileSizeInKb(path As String) As UInteger

            Dim f As New IO.FileInfo(path)
            ' Half values round to even on conversion: 2560 bytes (2.5) gives 2, 3584 bytes (3.5)
            ' gives 4.
            Return f.Length / 1024

        End Function

    End Class

End Namespace
