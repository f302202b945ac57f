Imports Microsoft.Win32
Imports Xunit
Imports Xunit.Abstractions
Imports Xunit.Sdk
Imports LorviLin.Common.Config

<Assembly: TestFramework("LorviLin.Engine.Tests.InstalledAddIn", "LorviLin.Engine.Tests")>
' The add-in's engine is one per process (Engine.Instance): the tests that load it run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the tests on an installed add-in, as the installer leaves it: the add-in's manifest in the
''' registry names the tests' folder as its binaries, and the install folder above it holds the
''' client customization (ApplicationSettings.bin, copied there by the build). Set before any test,
''' since the engine reads its folders once.
''' </summary>
Public Class InstalledAddIn
    Inherits XunitTestFramework

    Public Sub New(messageSink As IMessageSink)
        MyBase.New(messageSink)
        Registry.SetValue(SharedRegistryLocations.SettingsStorageKeyPath(), SharedRegistryLocations.ManifestRegistryValueName, $"file:///{AppDomain.CurrentDomain.BaseDirectory}Jalbera.LorviLin.Excel.vsto|vstolocal")
    End Sub
End Class
