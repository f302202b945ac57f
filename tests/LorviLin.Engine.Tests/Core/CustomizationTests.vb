Imports System.IO
Imports System.IO.Compression
Imports System.Threading
Imports System.Threading.Tasks
Imports LorviLin.Common.Event
Imports LorviLin.Engine.Config.UpdateSystem
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.BackendControllers
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange
Imports LorviLin.Engine.TemplatesAndStyles.Infra
Imports LorviLin.Engine.TemplatesAndStyles.Infra.Events
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeWindow
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Engine.Tools.UI.WPF.Toasters.ViewModels
Imports Xunit
Imports MsPowerPoint = Microsoft.Office.Interop.PowerPoint

Namespace Core
    Public Class CustomizationTests
        Private Class Recorder
            Implements IEventProcessor
            Public ReadOnly Received As New List(Of IEvent)
            Public ReadOnly Done As New ManualResetEventSlim(False)
            Public Sub Initialize() Implements IEventProcessor.Initialize
            End Sub
            Public Sub Process(e As IEvent) Implements IEventProcessor.Process
                SyncLock Received
                    Received.Add(e)
                End SyncLock
                Done.Set()
            End Sub
        End Class

        ''' <summary>Job: a downloaded customization is unpacked into the pending updates and announced once.</summary>
        <Fact>
        Public Sub ADownloadedCustomizationIsUnpackedIntoThePendingUpdatesAndAnnounced()
            Dim work = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "custo-" & Guid.NewGuid().ToString("N")))
            Dim name = "Custo" & Guid.NewGuid().ToString("N")
            Dim source = work.CreateSubdirectory("content")
            File.WriteAllText(Path.Combine(source.FullName, "styles.xml"), "<styles/>")
            Dim zipPath = Path.Combine(work.FullName, name & ".zip")
            ZipFile.CreateFromDirectory(source.FullName, zipPath)
            Dim destination = Path.Combine(LorviLin.Common.Config.FileSystem.PendingUpdates.FullName, name)
            Try
                Dim dispatcher As New EventDispatcher()
                Dim recorder As New Recorder()
                dispatcher.Subscribe(Of CustomizationUnpacked)(recorder)
                Dim manager As New UnpackerManager(dispatcher)

                manager.Start(New FileBackgroundUnpacker(zipPath))

                Assert.True(recorder.Done.Wait(TimeSpan.FromSeconds(20)))
                Assert.Single(recorder.Received)
                Assert.Equal("<styles/>", File.ReadAllText(Path.Combine(destination, "styles.xml")))
                Assert.False(File.Exists(zipPath))
                Assert.False(manager.IsUnzipOnGoing())
            Finally
                If Directory.Exists(destination) Then Directory.Delete(destination, True)
                work.Delete(True)
            End Try
        End Sub

        <Fact>
        Public Sub AnArchiveIsNotUnpackedOverAnExistingFolder()
            Dim work = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "custo-" & Guid.NewGuid().ToString("N")))
            Dim name = "Custo" & Guid.NewGuid().ToString("N")
            Dim source = work.CreateSubdirectory("content")
            File.WriteAllText(Path.Combine(source.FullName, "a.txt"), "new")
            Dim zipPath = Path.Combine(work.FullName, name & ".zip")
            ZipFile.CreateFromDirectory(source.FullName, zipPath)
            Dim destination = Directory.CreateDirectory(Path.Combine(LorviLin.Common.Config.FileSystem.PendingUpdates.FullName, name))
            Try
                Dim unpacker As New FileBackgroundUnpacker(zipPath)
                Dim calledBack As New ManualResetEventSlim(False)
                unpacker.Start(Sub() calledBack.Set())
                SpinWait.SpinUntil(Function() Not unpacker.IsUnpacking(), TimeSpan.FromSeconds(20))

                Assert.False(calledBack.IsSet)
                Assert.False(File.Exists(Path.Combine(destination.FullName, "a.txt")))
                Assert.True(File.Exists(zipPath))
            Finally
                destination.Delete(True)
                work.Delete(True)
            End Try
        End Sub

        <Fact>
        Public Sub SharePointCustomizationInformationSurvivesItsField()
            Dim exported = New Date(2026, 3, 4, 5, 6, 7)
            Dim json = SharePointCustomizationInformationSerializer.Serialize(
                New SharePointCustomizationInformation("Brand 2026", "jane", "ACME", "4.2.3.0", exported, True))

            Dim back = SharePointCustomizationInformationSerializer.Deserialize(json)

            Assert.Equal("Brand 2026", back.Name)
            Assert.Equal("jane", back.User)
            Assert.Equal("ACME", back.ClientCode)
            Assert.Equal("4.2.3.0", back.LorviLinVersion)
            Assert.Equal(exported, back.ExportDate)
            Assert.True(back.ContainsCustomizationParts)
            Assert.ThrowsAny(Of Newtonsoft.Json.JsonException)(Function() SharePointCustomizationInformationSerializer.Deserialize("not json"))
        End Sub

        Private Class ToasterRecorder
            Implements IToasterDisplayer
            Public ReadOnly Shown As New List(Of ToasterViewModel)
            Public Sub Display(toasterViewModel As ToasterViewModel, Optional window As IOfficeWindow = Nothing) Implements IToasterDisplayer.Display
                Shown.Add(toasterViewModel)
            End Sub
            Public Function DisplayWithSpinner(toasterWithSpinnerViewModel As ToasterWithSpinnerViewModel, Optional window As IOfficeWindow = Nothing) As Task(Of ICompletableToaster) Implements IToasterDisplayer.DisplayWithSpinner
                Throw New NotSupportedException()
            End Function
        End Class

        ''' <summary>Job: a new presentation, while a downloaded customization waits to be installed, brings the "new templates and styles" notice, once an interval.</summary>
        <Fact>
        Public Sub ANewPresentationWhileACustomizationWaitsToBeInstalledBringsTheNewTemplatesNotice()
            Dim toasters As New ToasterRecorder()
            NinjectKernel.Kernel.Rebind(Of TemplatesAndStylesOutdatedEventProcessor)().ToConstant(New TemplatesAndStylesOutdatedEventProcessor(toasters, NinjectKernel.Get(Of IEventDispatcher)(), New CustomizationRetrievalService(), TimeSpan.FromHours(1)))
            Dim application As New MsPowerPoint.Application()
            Dim addIn As New OfficeAddin.PowerPointAddIn.ThisAddIn(application)
            Config.LocalSettings.UserSettings.Instance.TargetEnvironment = LorviLin.Common.Config.TargetEnvironment.Local
            addIn.GetRibbonExtensibility()
            addIn.OnStartup()
            Dim pending = LorviLin.Common.Config.FileSystem.PendingUpdates.CreateSubdirectory("1")
            Try
                application.Presentations.Add()
                Assert.Empty(toasters.Shown)

                File.WriteAllText(Path.Combine(pending.FullName, Customization.JsonCustomizationContentFile), Newtonsoft.Json.JsonConvert.SerializeObject(New With {.ClientCode = Config.ClientSettings.ClientSettingsHelper.GetClientCode(), .Name = "Brand", .Version = "1.0.0.0", .User = "jane", .ExportDate = Date.Today}))
                application.Presentations.Add()
                application.Presentations.Add()

                Assert.Single(toasters.Shown)
            Finally
                pending.Delete(True)
            End Try
        End Sub

        <Fact>
        Public Sub TemplateChangesAreDispatchedOnceUntilSignalledAgain()
            Dim dispatcher As New EventDispatcher()
            Dim recorder As New Recorder()
            dispatcher.Subscribe(Of TemplatesAndStylesChanged)(recorder)
            Dim handler As New TemplatesAndStylesChangeHandler(dispatcher)

            handler.DispatchEventIfNeeded()
            Assert.Empty(recorder.Received)

            handler.SignalPowerPointTableStylesOutOfDate()
            handler.SignalExcelStylesOutOfDate()
            Assert.True(handler.HasPendingTemplatesAndStylesChanges)
            Assert.True(handler.HasPendingPowerPointTableStylesChanges)
            Assert.False(handler.HasPendingWordTemplatesChanges)

            handler.DispatchEventIfNeeded()
            handler.DispatchEventIfNeeded()
            Assert.Single(recorder.Received)
            Assert.True(handler.HasPendingExcelThemesChanges)

            handler.SignalAllIsUpToDate()
            Assert.False(handler.HasPendingTemplatesAndStylesChanges)
        End Sub
    End Class
End Namespace
