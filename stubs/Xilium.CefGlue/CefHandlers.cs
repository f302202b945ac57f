// Stand-in for Xilium.CefGlue (see CefRuntime.cs): the client, application and handler bases that
// the engine (002) subclasses. CEF calls these overridables; with no CEF present nothing does.
using System;
using System.IO;

namespace Xilium.CefGlue
{
    public abstract class CefApp
    {
        protected virtual void OnBeforeCommandLineProcessing(string processType, CefCommandLine commandLine)
        {
        }
    }

    public abstract class CefClient
    {
        protected virtual CefDisplayHandler GetDisplayHandler() => null;

        protected virtual CefLifeSpanHandler GetLifeSpanHandler() => null;

        protected virtual CefRenderHandler GetRenderHandler() => null;

        protected virtual CefRequestHandler GetRequestHandler() => null;

        protected virtual CefContextMenuHandler GetContextMenuHandler() => null;

        protected virtual void Dispose(bool disposing)
        {
        }
    }

    public abstract class CefDisplayHandler
    {
        protected virtual bool OnConsoleMessage(CefBrowser browser, CefLogSeverity level, string message, string source, int line) => false;
    }

    public abstract class CefLifeSpanHandler
    {
        protected virtual void OnAfterCreated(CefBrowser browser)
        {
        }
    }

    public abstract class CefRequestHandler
    {
        protected virtual CefReturnValue OnBeforeResourceLoad(CefBrowser browser, CefFrame frame, CefRequest request, CefRequestCallback callback) => CefReturnValue.Continue;
    }

    public abstract class CefContextMenuHandler
    {
        protected virtual void OnBeforeContextMenu(CefBrowser browser, CefFrame frame, CefContextMenuParams state, CefMenuModel model)
        {
        }

        protected virtual bool OnContextMenuCommand(CefBrowser browser, CefFrame frame, CefContextMenuParams state, int commandId, CefEventFlags eventFlags) => false;

        protected virtual void OnContextMenuDismissed(CefBrowser browser, CefFrame frame)
        {
        }

        protected virtual bool RunContextMenu(CefBrowser browser, CefFrame frame, CefContextMenuParams parameters, CefMenuModel model, CefRunContextMenuCallback callback) => false;
    }

    public abstract class CefAccessibilityHandler
    {
        protected abstract void OnAccessibilityTreeChange(CefValue value);

        protected abstract void OnAccessibilityLocationChange(CefValue value);
    }

    public abstract class CefRenderHandler
    {
        protected abstract CefAccessibilityHandler GetAccessibilityHandler();

        protected virtual bool GetRootScreenRect(CefBrowser browser, ref CefRectangle rect) => false;

        protected abstract void GetViewRect(CefBrowser browser, ref CefRectangle rect);

        protected virtual bool GetScreenPoint(CefBrowser browser, int viewX, int viewY, ref int screenX, ref int screenY) => false;

        protected virtual bool GetScreenInfo(CefBrowser browser, CefScreenInfo screenInfo) => false;

        protected virtual void OnPopupShow(CefBrowser browser, bool show)
        {
        }

        protected virtual void OnPopupSize(CefBrowser browser, CefRectangle rect)
        {
        }

        protected virtual void OnAcceleratedPaint(CefBrowser browser, CefPaintElementType type, CefRectangle[] dirtyRects, IntPtr sharedHandle)
        {
        }

        protected abstract void OnPaint(CefBrowser browser, CefPaintElementType type, CefRectangle[] dirtyRects, IntPtr buffer, int width, int height);

        protected virtual void OnCursorChange(CefBrowser browser, IntPtr cursorHandle, CefCursorType type, CefCursorInfo customCursorInfo)
        {
        }

        protected virtual void OnScrollOffsetChanged(CefBrowser browser, double x, double y)
        {
        }

        protected virtual void OnImeCompositionRangeChanged(CefBrowser browser, CefRange selectedRange, CefRectangle[] characterBounds)
        {
        }
    }

    /// <summary>Answers one request: the browser reads the headers, then the body in pieces.</summary>
    public abstract class CefResourceHandler
    {
        protected abstract bool ProcessRequest(CefRequest request, CefCallback callback);

        protected abstract void GetResponseHeaders(CefResponse response, out long responseLength, out string redirectUrl);

        protected abstract bool ReadResponse(Stream response, int bytesToRead, out int bytesRead, CefCallback callback);

        protected virtual bool CanGetCookie(CefCookie cookie) => true;

        protected virtual bool CanSetCookie(CefCookie cookie) => true;

        protected abstract void Cancel();
    }

    public abstract class CefSchemeHandlerFactory
    {
        protected abstract CefResourceHandler Create(CefBrowser browser, CefFrame frame, string schemeName, CefRequest request);
    }
}
