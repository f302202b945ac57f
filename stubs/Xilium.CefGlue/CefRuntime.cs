// Stand-in for Xilium.CefGlue, the .NET binding of the Chromium Embedded Framework (CEF) that the
// engine (002) shows its web panes with (Jsto). No registry serves it, and Chromium is a renderer,
// which is not rebuilt: this plain stand-in holds the types and members 002 calls, so that its
// code compiles. The CEF runtime is never present, so loading it throws NotSupportedException and
// the callers' fallbacks run; the handler classes 002 overrides are plain bases with no default work.
using System;
using System.Collections.Specialized;

namespace Xilium.CefGlue
{
    public static class CefRuntime
    {
        /// <summary>The CEF build this binding expects: none, as no CEF is loaded here.</summary>
        public static string GetExpectedCefVersion() => "0.0.0";

        public static void Load(string path) => throw NotPresent();

        public static void CheckVersionByApiHash() => throw NotPresent();

        public static void Initialize(CefMainArgs args, CefSettings settings, CefApp application, IntPtr windowsSandboxInfo) => throw NotPresent();

        public static bool RegisterSchemeHandlerFactory(string schemeName, string domainName, CefSchemeHandlerFactory factory) => throw NotPresent();

        internal static Exception NotPresent() =>
            new NotSupportedException("The Chromium Embedded Framework (libcef) is not part of this build: no CEF runtime can be loaded.");
    }

    public sealed class CefVersionMismatchException : Exception
    {
        public CefVersionMismatchException(string message) : base(message)
        {
        }
    }

    public sealed class CefMainArgs
    {
        public CefMainArgs(string[] args)
        {
            Args = args;
        }

        public string[] Args { get; }
    }

    public sealed class CefSettings
    {
        public string LogFile { get; set; }
        public CefLogSeverity LogSeverity { get; set; }
        public string Locale { get; set; }
        public bool MultiThreadedMessageLoop { get; set; }
        public bool WindowlessRenderingEnabled { get; set; }
        public string BrowserSubprocessPath { get; set; }
        public CefColor BackgroundColor { get; set; }
        public string ResourcesDirPath { get; set; }
        public string LocalesDirPath { get; set; }
    }

    public sealed class CefBrowserSettings
    {
        public string AcceptLanguageList { get; set; }
        public CefColor BackgroundColor { get; set; }
    }

    public enum CefLogSeverity
    {
        Default,
        Verbose,
        Info,
        Warning,
        Error,
        Fatal,
        Disable = 99,
    }

    public struct CefColor
    {
        public CefColor(byte alpha, byte red, byte green, byte blue)
        {
            A = alpha;
            R = red;
            G = green;
            B = blue;
        }

        public byte A { get; }
        public byte R { get; }
        public byte G { get; }
        public byte B { get; }
    }

    public struct CefRectangle
    {
        public CefRectangle(int x, int y, int width, int height)
        {
            X = x;
            Y = y;
            Width = width;
            Height = height;
        }

        public int X { get; set; }
        public int Y { get; set; }
        public int Width { get; set; }
        public int Height { get; set; }
    }

    public struct CefPoint
    {
        public CefPoint(int x, int y)
        {
            X = x;
            Y = y;
        }

        public int X { get; set; }
        public int Y { get; set; }
    }

    public struct CefRange
    {
        public int From { get; set; }
        public int To { get; set; }
    }

    public enum CefPaintElementType
    {
        View,
        Popup,
    }

    public enum CefReturnValue
    {
        Cancel,
        Continue,
        ContinueAsync,
    }

    [Flags]
    public enum CefEventFlags
    {
        None = 0,
    }

    public enum CefCursorType
    {
        Pointer,
    }

    /// <summary>A browser: made only by a running CEF, so none exists here.</summary>
    public sealed class CefBrowser
    {
        private CefBrowser()
        {
        }

        public int Identifier { get; }

        public CefBrowserHost GetHost() => throw CefRuntime.NotPresent();

        public CefFrame GetMainFrame() => throw CefRuntime.NotPresent();

        public void Reload() => throw CefRuntime.NotPresent();

        public string[] GetFrameNames() => throw CefRuntime.NotPresent();

        public CefFrame GetFrame(string name) => throw CefRuntime.NotPresent();
    }

    public sealed class CefBrowserHost
    {
        private CefBrowserHost()
        {
        }

        public static void CreateBrowser(CefWindowInfo windowInfo, CefClient client, CefBrowserSettings settings, string url) => throw CefRuntime.NotPresent();

        public void ShowDevTools(CefWindowInfo windowInfo, CefClient client, CefBrowserSettings browserSettings, CefPoint inspectElementAt) => throw CefRuntime.NotPresent();

        public IntPtr GetWindowHandle() => throw CefRuntime.NotPresent();

        public void CloseBrowser(bool forceClose) => throw CefRuntime.NotPresent();

        public void WasResized() => throw CefRuntime.NotPresent();

        public void SendMouseMoveEvent(CefMouseEvent mouseEvent, bool mouseLeave) => throw CefRuntime.NotPresent();

        public void SendMouseClickEvent(CefMouseEvent mouseEvent, CefMouseButtonType type, bool mouseUp, int clickCount) => throw CefRuntime.NotPresent();

        public void SendMouseWheelEvent(CefMouseEvent mouseEvent, int deltaX, int deltaY) => throw CefRuntime.NotPresent();

        public void SendKeyEvent(CefKeyEvent keyEvent) => throw CefRuntime.NotPresent();
    }

    public struct CefMouseEvent
    {
        public CefMouseEvent(int x, int y, CefEventFlags modifiers)
        {
            X = x;
            Y = y;
            Modifiers = modifiers;
        }

        public int X { get; set; }
        public int Y { get; set; }
        public CefEventFlags Modifiers { get; set; }
    }

    public enum CefMouseButtonType
    {
        Left,
        Middle,
        Right,
    }

    public enum CefKeyEventType
    {
        RawKeyDown,
        KeyDown,
        KeyUp,
        Char,
    }

    public sealed class CefKeyEvent
    {
        public CefKeyEventType EventType { get; set; }
        public int WindowsKeyCode { get; set; }
        public char Character { get; set; }
        public CefEventFlags Modifiers { get; set; }
    }

    public sealed class CefFrame
    {
        private CefFrame()
        {
        }

        public void ExecuteJavaScript(string code, string url, int line) => throw CefRuntime.NotPresent();

        public void LoadUrl(string url) => throw CefRuntime.NotPresent();
    }

    /// <summary>Where a browser is shown: kept until CreateBrowser, which needs the runtime.</summary>
    public sealed class CefWindowInfo
    {
        private CefWindowInfo()
        {
        }

        public static CefWindowInfo Create() => new CefWindowInfo();

        public IntPtr ParentHandle { get; private set; }
        public CefRectangle Bounds { get; private set; }
        public string Name { get; private set; }

        public void SetAsChild(IntPtr parentHandle, CefRectangle rectangle)
        {
            ParentHandle = parentHandle;
            Bounds = rectangle;
        }

        public void SetAsPopup(IntPtr parentHandle, string windowName)
        {
            ParentHandle = parentHandle;
            Name = windowName;
        }

        public bool WindowlessRendering { get; private set; }

        public void SetAsWindowless(IntPtr parentHandle, bool transparent)
        {
            ParentHandle = parentHandle;
            WindowlessRendering = true;
        }
    }

    public sealed class CefCommandLine
    {
        private CefCommandLine()
        {
        }

        public void AppendSwitch(string name) => throw CefRuntime.NotPresent();
    }

    public sealed class CefRequest
    {
        private CefRequest()
        {
        }

        public string Url { get; set; }

        public CefPostData PostData { get; set; }
    }

    /// <summary>A request's body, in the elements the page sent it in.</summary>
    public sealed class CefPostData
    {
        private readonly System.Collections.Generic.List<CefPostDataElement> _elements = new System.Collections.Generic.List<CefPostDataElement>();

        public static CefPostData Create() => new CefPostData();

        public void Add(CefPostDataElement element) => _elements.Add(element);

        public CefPostDataElement[] GetElements() => _elements.ToArray();
    }

    public sealed class CefPostDataElement
    {
        private byte[] _bytes = new byte[0];

        public static CefPostDataElement Create() => new CefPostDataElement();

        public void SetToBytes(byte[] bytes) => _bytes = (byte[])bytes.Clone();

        public byte[] GetBytes() => (byte[])_bytes.Clone();
    }

    public sealed class CefResponse
    {
        private CefResponse()
        {
        }

        public int Status { get; set; }

        public void SetHeaderMap(NameValueCollection headers) => throw CefRuntime.NotPresent();
    }

    public sealed class CefCallback
    {
        private CefCallback()
        {
        }

        public void Continue() => throw CefRuntime.NotPresent();
    }

    public sealed class CefMenuModel
    {
        private CefMenuModel()
        {
        }

        public bool Clear() => throw CefRuntime.NotPresent();
    }

    public sealed class CefContextMenuParams
    {
        private CefContextMenuParams()
        {
        }
    }

    public sealed class CefRunContextMenuCallback
    {
        private CefRunContextMenuCallback()
        {
        }
    }

    public sealed class CefRequestCallback
    {
        private CefRequestCallback()
        {
        }
    }

    public sealed class CefValue
    {
        private CefValue()
        {
        }
    }

    public sealed class CefCookie
    {
        private CefCookie()
        {
        }
    }

    public sealed class CefScreenInfo
    {
        private CefScreenInfo()
        {
        }
    }

    public sealed class CefCursorInfo
    {
        private CefCursorInfo()
        {
        }
    }
}
