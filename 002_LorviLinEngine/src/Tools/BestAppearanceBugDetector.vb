' Reports whether Office may show a display problem: major version 16 or later, Best Appearance
' mode for the current app, and its main window at lower DPI than the system.
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Wpf

Namespace Tools

Public Class BestAppearanceBugDetector

    Public Shared Function MayHaveBug() As Boolean

        Try
            If OfficeVersionHelper.GetMajorVersionNumber() >= 16 AndAlso OfficeIsInBestAppearance() AndAlso OfficeIsDisplayedOnSecondaryScreenWithLowerScaling() Then
                Log.Error("Possible 'Best Appearance' bug detected !")
                Return True
            End If
        Catch ex As Exception
            ' Any exception from the checks is logged and the result is False.
            Log.Error("Unexpected error", ex)
        End Try

        Return False

    End Function

    Private Shared Function OfficeIsDisplayedOnSecondaryScreenWithLowerScaling() As Boolean
        Dim officeDpi = PerMonitorDPIHelper.GetWindowDpi(Engine.Instance.GetMainWindowHandle())
        Dim systemDpi = PerMonitorDPIHelper.GetSystemDpi()
        ' Example: window at 96 DPI with system at 144 gives True.
        Return (officeDpi < systemDpi)
    End Function

    Private Shared Function OfficeIsInBestAppearance() As Boolean
        Dim officeAppType = OfficeAppTypeFinder.CurrentAppType
        ' With no known app type the mode can't be read, so False.
        If officeAppType Is Nothing Then Return False

        Return Common.Config.RegistryLocations.DisplayModeIsBestAppearance(officeAppType.Value)

    End Function

End Class

End Namespace
