' Times a prepare run and compares the workbook's file size before and after it. Start starts the
' stopwatch and records the old size in KB, and TimeSpent and NewSize read the clock and the same
' file again, so both belong after the work is done.
Imports System.IO
Imports LorviLin.Common.Language

Namespace ExcelToolbox.Modeling.Prepare
    Public Class FinalReport
        Private ReadOnly _timer As New Stopwatch()

        Private _prepareWorkbookName As String

        Public ReadOnly Property TimeSpent As String
            Get
                ' Stopping on read freezes the clock, so later reads report the same duration.
                _timer.Stop()

                Dim elapsed = _timer.Elapsed

                ' Under a minute the seconds are floored at 1, so 0.4 s shows "1s", while 2 min 5
                ' s shows "2m5s".
                Return String.Format(Messages.Instance.Excel.Modeling.Clean.FinalReport.TimeSpent,
                                   If(elapsed.Minutes > 0, $"{elapsed.Minutes}m{elapsed.Seconds}s", $"{Math.Max(1, elapsed.Seconds)}s"))
            End Get
        End Property

        Public ReadOnly Property NewSize As String
            Get
                Return TryGetFileSize(_prepareWorkbookName)
            End Get
        End Property

        Public Property OldSize As String

        Public ReadOnly Property SizeRatio As Double
            Get
                Try
                    ' A "?" size makes CInt throw and the ratio fall back to 0; new 300 with old
                    ' 1200 gives 0.25.
                    Return CDbl(CInt(NewSize)) / CType(CInt(OldSize), Double)
                Catch
                    Return 0
                End Try
            End Get
        End Property

        Public Sub Start(prepareWorkbookName As String)
            _timer.Start()
            _prepareWorkbookName = prepareWorkbookName
            OldSize = TryGetFileSize(_prepareWorkbookName)
        End Sub

        Private Shared Function TryGetFileSize(path As String) As String
            Try
                Return GetFileSizeInKb(path)
            Catch
                Return "?"
            End Try
        End Function

        Private Shared Function GetFileSizeInKb(path As String) As Integer
            Dim fileInfo As New FileInfo(path)

            ' Dividing gives a Double that CType rounds to the nearest integer, so 1536 bytes
            ' gives 2.
            Return CType(fileInfo.Length / 1024, Integer)
        End Function

    End Class
End Namespace
