Imports System.Reflection
Imports System.Xml.Linq
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools
Imports LorviLin.Engine
Imports LorviLin.Engine.OfficeAddin
Imports MsExcel = Microsoft.Office.Interop.Excel
Imports MsPowerPoint = Microsoft.Office.Interop.PowerPoint
Imports MsWord = Microsoft.Office.Interop.Word

''' <summary>
''' Plays Office's part for the LorviLin add-in, and no more: it makes a stand-in PowerPoint, Excel
''' or Word holding a small document, loads the host's ThisAddIn as VSTO would (its ribbon object,
''' GetCustomUI, startup, its COM add-in entry, the ribbon's onLoad), prints the ribbon, then presses the control named on
''' the command line, or calls the engine member named instead, and prints what changed.
'''   OfficeHost PowerPoint SpreadWidthButton     (pressed: refused, no licence)
'''   OfficeHost PowerPoint TrySpreadWidth        (the job, at the engine member the control calls)
''' </summary>
Module Program

    Function Main(args As String()) As Integer
        If args.Length = 0 Then
            Console.WriteLine("usage: OfficeHost PowerPoint|Excel|Word [control id | engine member]")
            Return 2
        End If
        Dim host = OpenHost(args(0))
        If host Is Nothing Then
            Console.WriteLine($"unknown host {args(0)}")
            Return 2
        End If

        ' What the installer leaves: the add-in's manifest in the registry, naming its binaries (this folder).
        Microsoft.Win32.Registry.SetValue(LorviLin.Common.Config.SharedRegistryLocations.SettingsStorageKeyPath(), LorviLin.Common.Config.SharedRegistryLocations.ManifestRegistryValueName, $"file:///{AppDomain.CurrentDomain.BaseDirectory}Jalbera.LorviLin.Excel.vsto|vstolocal")
        ' The add-in's servers are those of this machine.
        LorviLin.Engine.Config.LocalSettings.UserSettings.Instance.TargetEnvironment = LorviLin.Common.Config.TargetEnvironment.Local

        ' Office's UI thread: what the add-in posts to it runs when its messages are pumped.
        Threading.SynchronizationContext.SetSynchronizationContext(New Windows.Forms.WindowsFormsSynchronizationContext())
        ' What VSTO does: the ribbon object first, its XML, then startup and the ribbon's onLoad.
        Dim ribbon = host.AddIn.GetRibbonExtensibility()
        Dim ribbonXml = XDocument.Parse(ribbon.GetCustomUI(host.RibbonId))
        host.AddIn.OnStartup()
        host.AddIn.ConnectTo(host.ComAddIns, host.AddIn.GetType().GetCustomAttribute(Of Runtime.InteropServices.ProgIdAttribute)().Value)
        Callback(ribbon, ribbonXml.Root.Attribute("onLoad").Value).Invoke(ribbon, {New LoadedRibbonUI()})
        ' The background update the add-in's start left on the UI thread.
        Windows.Forms.Application.DoEvents()
        PrintRibbon(ribbon, ribbonXml)
        Dim result = If(args.Length >= 2, Press(host, ribbon, ribbonXml, args(1)), 0)
        host.AddIn.OnShutdown()
        Return result
    End Function

    ''' <summary>Presses the control named, or calls the engine member named instead, and prints what changed.</summary>
    Private Function Press(host As Host, ribbon As IRibbonExtensibility, ribbonXml As XDocument, name As String) As Integer
        Dim before = host.Describe()
        Dim control = ribbonXml.Descendants().FirstOrDefault(Function(element) element.Attribute("id")?.Value = name)
        Try
            If control IsNot Nothing Then
                Console.WriteLine($"pressing {name}")
                Callback(ribbon, control.Attribute("onAction").Value).Invoke(ribbon, {New PressedRibbonControl(name)})
            Else
                Dim member = Engine.Instance.GetType().GetMethod(name, Type.EmptyTypes)
                If member Is Nothing Then
                    Console.WriteLine($"no control or engine member named {name}")
                    Return 2
                End If
                Console.WriteLine($"calling the engine's {name}")
                member.Invoke(Engine.Instance, Nothing)
            End If
        Catch ex As TargetInvocationException
            Console.WriteLine($"{name} failed: {ex.InnerException.Message}")
        End Try
        PrintChanges(before, host.Describe())
        Return 0
    End Function

    ''' <summary>A host: its add-in, the id of its ribbon, and what its document holds, line by line.</summary>
    Private Class Host
        Public AddIn As AddInBase
        Public ComAddIns As COMAddIns
        Public RibbonId As String
        Public Describe As Func(Of List(Of String))
    End Class

    Private Function OpenHost(name As String) As Host
        Select Case name.ToLowerInvariant()
            Case "powerpoint"
                Dim application As New MsPowerPoint.Application()
                Dim slide = application.Presentations.Add().Slides.Add(1, MsPowerPoint.PpSlideLayout.ppLayoutBlank)
                For Each width In {100, 150, 200}
                    slide.Shapes.AddShape(MsoAutoShapeType.msoShapeRectangle, 50 + width * 2, 100, width, 80)
                Next
                slide.Shapes.Range().Select()
                Return New Host With {
                    .AddIn = New OfficeAddin.PowerPointAddIn.ThisAddIn(application),
                    .ComAddIns = application.COMAddIns,
                    .RibbonId = "Microsoft.PowerPoint.Presentation",
                    .Describe = Function() slide.Shapes.Cast(Of MsPowerPoint.Shape)().Select(Function(shape) $"{shape.Name}: left {shape.Left}, top {shape.Top}, width {shape.Width}, height {shape.Height}").ToList()}
            Case "excel"
                Dim application As New MsExcel.Application()
                Dim workbook = application.Workbooks.Add()
                Dim sheet = DirectCast(workbook.ActiveSheet, MsExcel.Worksheet)
                sheet.Range("A1").Value2 = 1200
                sheet.Range("A2").Formula = "=A1*2"
                sheet.Range("A1:A2").Select()
                Return New Host With {
                    .AddIn = New OfficeAddin.ExcelAddIn.ThisAddIn(application),
                    .ComAddIns = application.COMAddIns,
                    .RibbonId = "Microsoft.Excel.Workbook",
                    .Describe = Function() New List(Of String) From {
                        $"workbook structure protected: {workbook.ProtectStructure}",
                        $"{sheet.Name} protected: {sheet.ProtectContents}",
                        $"A1: {sheet.Range("A1").Value2}, A2: {sheet.Range("A2").Formula}"}}
            Case "word"
                Dim application As New MsWord.Application()
                Dim document = application.Documents.Add()
                document.Content.Text = "1234.50"
                document.Content.Select()
                Return New Host With {
                    .AddIn = New OfficeAddin.WordAddIn.ThisAddIn(application),
                    .ComAddIns = application.COMAddIns,
                    .RibbonId = "Microsoft.Word.Document",
                    .Describe = Function() New List(Of String) From {$"text: {document.Content.Text}"}}
        End Select
        Return Nothing
    End Function

    Private Function Callback(ribbon As Object, name As String) As MethodInfo
        Return ribbon.GetType().GetMethod(name, BindingFlags.Public Or BindingFlags.Instance)
    End Function

    ''' <summary>Prints each tab, group and control with the label the ribbon gives it, as Office shows them.</summary>
    Private Sub PrintRibbon(ribbon As Object, ribbonXml As XDocument)
        For Each element In ribbonXml.Descendants().Where(Function(e) e.Attribute("id") IsNot Nothing OrElse e.Attribute("idQ") IsNot Nothing)
            Dim depth = element.Ancestors().Count() - 3
            Dim id = If(element.Attribute("id")?.Value, element.Attribute("idQ").Value)
            Dim label = element.Attribute("label")?.Value
            Dim getLabel = element.Attribute("getLabel")?.Value
            If label Is Nothing AndAlso getLabel IsNot Nothing Then
                ' As Office does, a callback that fails leaves the label empty.
                Try
                    label = CStr(Callback(ribbon, getLabel).Invoke(ribbon, {New PressedRibbonControl(id)}))
                Catch ex As TargetInvocationException
                    label = ""
                End Try
            End If
            Console.WriteLine($"{New String(" "c, Math.Max(0, depth) * 2)}{element.Name.LocalName} {id}: {label}")
        Next
    End Sub

    Private Sub PrintChanges(before As List(Of String), after As List(Of String))
        Dim changed = after.Except(before).ToList()
        If changed.Count = 0 Then
            Console.WriteLine("nothing changed")
            Return
        End If
        For Each line In before.Except(after)
            Console.WriteLine($"- {line}")
        Next
        For Each line In changed
            Console.WriteLine($"+ {line}")
        Next
    End Sub
End Module
