' Builds, once at construction, every filesystem path needed to locate a Chromium/CEF binary
' package. All paths nest under a subfolder named for the CEF version the runtime expects plus the
' process bitness. The properties are read-only, so a different root folder needs a new instance.
Imports System.IO
Imports Xilium.CefGlue

Namespace Jsto.Binaries
Friend Class BinariesPath
	Public ReadOnly Property ChromiumBinariesRootFolder As String
	Public ReadOnly Property BrowserExecutablePath As String
	Public ReadOnly Property ResourcesDirPath As String
	Public ReadOnly Property LocalesDirPath As String
	Public ReadOnly Property ChromiumCurrentVersionBinariesFolder As String
	Public ReadOnly Property CefDllPath As String
	Public ReadOnly Property CefPackageName As String

	''' <summary>
	''' Initialize a new instance of <see cref="BinariesPath"/>
	''' </summary>
	''' <param name="chromiumBinariesFolder">Parent folder of Chromium binaries.</param>
	Public Sub New(chromiumBinariesFolder As String)
		ChromiumBinariesRootFolder = chromiumBinariesFolder
		Dim cefVersion = CefRuntime.GetExpectedCefVersion()
		' Bitness follows the running process, not the OS, so a 32-bit process on 64-bit Windows
		' selects the x86 package.
		Dim architecture As String = If(Environment.Is64BitProcess, "x64", "x86")
		' For example, expected version V in a 64-bit process yields the folder name "V.x64".
		Dim packageName = $"{cefVersion}.{architecture}"
		ChromiumCurrentVersionBinariesFolder = Path.Combine(chromiumBinariesFolder, packageName)
		BrowserExecutablePath = Path.Combine(ChromiumCurrentVersionBinariesFolder, "LorviLinBrowser.exe")
		CefDllPath = Path.Combine(ChromiumCurrentVersionBinariesFolder, "libcef.dll")
		ResourcesDirPath = Path.Combine(ChromiumCurrentVersionBinariesFolder, "Resources")
		' Locales sit inside Resources, so ResourcesDirPath must be assigned before this line.
		LocalesDirPath = Path.Combine(ResourcesDirPath, "locales")
		CefPackageName = packageName
	End Sub
End Class
End Namespace
