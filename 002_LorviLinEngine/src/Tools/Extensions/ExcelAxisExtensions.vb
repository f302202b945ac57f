' Probes a chart Axis over COM: each function reads one property inside Try and maps any failure
' to False. Callers can then ask whether an axis, its gridlines or their line formats exist
' without handling exceptions, and DebuggerNonUserCode keeps the debugger from stopping on the
' expected failures.
Imports Microsoft.Office.Interop.Excel

Namespace Tools.Extensions
    Friend Module ExcelAxisExtensions

        <DebuggerNonUserCode>
        <Runtime.CompilerServices.Extension()>
        Friend Function Exists(axis As Axis) As Boolean
            Try
                ' The value is discarded; the read is only a probe, and a throw means the axis is
                ' treated as absent.
                Dim format = axis.Format
                Return True
            Catch
                Return False
            End Try
        End Function

        <DebuggerNonUserCode>
        <Runtime.CompilerServices.Extension()>
        Friend Function SaferHasMajorGridlines(axis As Axis) As Boolean
            Try
                ' An axis that cannot report gridlines reads as having none.
                Return axis.HasMajorGridlines
            Catch
                Return False
            End Try
        End Function

        <DebuggerNonUserCode>
        <Runtime.CompilerServices.Extension()>
        Friend Function SaferHasMinorGridlines(axis As Axis) As Boolean
            Try
                Return axis.HasMinorGridlines
            Catch
                Return False
            End Try
        End Function

        <DebuggerNonUserCode>
        <Runtime.CompilerServices.Extension()>
        Friend Function SaferHasMajorGridlinesLineFormat(axis As Axis) As Boolean
            Try
                ' If the axis has no major gridlines, reaching MajorGridlines throws, so this also
                ' returns False in that case.
                Return axis.MajorGridlines.Format.Line IsNot Nothing
            Catch
                Return False
            End Try
        End Function

        <DebuggerNonUserCode>
        <Runtime.CompilerServices.Extension()>
        Friend Function SaferHasMinorGridlinesLineFormat(axis As Axis) As Boolean
            Try
                ' Same probe as the major version, applied to the minor gridlines chain.
                Return axis.MinorGridlines.Format.Line IsNot Nothing
            Catch
                Return False
            End Try
        End Function

    End Module
End Namespace
