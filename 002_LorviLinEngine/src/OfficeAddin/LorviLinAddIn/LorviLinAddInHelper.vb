Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.ShortCuts

Namespace OfficeAddin.LorviLinAddIn
    ''' <summary>
    ''' What the ribbon asks of the add-in's shortcuts: the keytip of the LorviLin tab and the
    ''' shortcut of a button, shown in its tooltip. Both read the current application's shortcuts
    ''' from the repository the add-in sets at start-up.
    ''' </summary>
    Public Class LorviLinAddInHelper
        ''' <summary>The keytip used until the shortcuts are loaded, the same as ShortCuts' default.</summary>
        Public Const DefaultLorviLinTabKeytip As String = "U"

        ''' <summary>Set by the add-in once its shortcuts are initialized.</summary>
        Public Shared Property ShortCutsRepository As ShortCutsRepository

        ''' <summary>
        ''' Loads the host application's shortcuts (the user's, else the team's) and hooks the
        ''' keyboard so they work. A machine without Windows' keyboard hook keeps the shortcuts
        ''' listed but not pressed (the hook's library or entry point is missing).
        ''' </summary>
        Public Shared Sub InitializeShortCuts(application As SupportedApplications)
            Dim repository = NinjectKernel.Get(Of ShortCutsRepository)()
            repository.InitializeApplicationShortCuts(application, New List(Of ShortCutItem)())
            ShortCutsRepository = repository
            Try
                NinjectKernel.Get(Of ShortCutsHook)().Hook()
            Catch ex As TypeLoadException
                Log.Warning("No keyboard hook on this machine: the shortcuts are not hooked", ex)
            End Try
        End Sub

        Public Shared Function GetLorviLinTabKeytip() As String
            Dim keytip = ShortCutsRepository?.CurrentApplicationShortCuts?.LorviLinTabKeytip
            Return If(String.IsNullOrEmpty(keytip), DefaultLorviLinTabKeytip, keytip)
        End Function

        ''' <summary>
        ''' The key combination of the active, set shortcut named after the button (for example
        ''' "Ctrl+Shift+V"), or Nothing when the button has none.
        ''' </summary>
        Public Shared Function GetShortCutKeyFromButtonName(buttonName As String) As String
            Dim shortCuts = ShortCutsRepository?.CurrentApplicationShortCuts?.ShortCutsList
            If shortCuts Is Nothing OrElse String.IsNullOrEmpty(buttonName) Then Return Nothing
            Dim shortCut = shortCuts.FirstOrDefault(Function(item) item.ActiveAndSet AndAlso String.Equals(item.Name, buttonName, StringComparison.OrdinalIgnoreCase))
            Return shortCut?.KeyWithModifiers
        End Function
    End Class
End Namespace
