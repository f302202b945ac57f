Imports System.IO

Namespace Jsto
''' <summary>
''' The developer tools the test set-up runs (ChromiumRuntime.InitializeFromTests), found in the
''' folders of the PATH.
''' </summary>
Friend NotInheritable Class Executable
    ''' <summary>
    ''' Node.js, whose npm builds the web component.
    ''' </summary>
    Public Shared ReadOnly nodejs As String = "Node.js"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The full path of fileName in the first PATH folder that holds it; throws naming the tool
    ''' when none does.
    ''' </summary>
    Public Shared Function GetPathOrThrow(toolName As String, fileName As String) As String
        Dim folders = If(Environment.GetEnvironmentVariable("PATH"), "").Split(Path.PathSeparator)
        Dim found = folders.Where(Function(folder) folder <> "").Select(Function(folder) Path.Combine(folder, fileName)).FirstOrDefault(AddressOf File.Exists)
        If found Is Nothing Then Throw New FileNotFoundException($"{toolName} is needed: {fileName} was not found in the PATH", fileName)
        Return found
    End Function
End Class
End Namespace
